' Reads supply status from printers over SNMP, maps counter positions to OIDs, records supply
' readings, writes log files, encrypts text and builds the per-device inventory files.
' FujiGetSupplyData uses GetSupplyTypeFuji, a description query and GetSupplyAmount, then fills a
' DeviceSuppliesData from a fixed table keyed on the supply index. Suprimentos_Fuji appends CSV
' lines to _detailLines. Later, SaveInventoryReport encrypts each of those lines with Cypher into
' SupplyList, and filters _reportLines into CounterList and a counter file. _errorLog is shared
' state: the failure path of SaveInventoryReport fills it, and GravaLogError or GravaLogRun
' appends it to a text file and then empties it.
Imports System.Security.Cryptography

Partial Public Class GetData

    'log de erro e depuração
#Region "declaração"
    'Dados destinados a gravação em log de erro

#End Region

#Region " Fuji_Xerox "


    ''' <summary>
    ''' Builds one supply record for MarkerSupplyIndex. Three SNMP reads run first, in order: the
    ''' type, the description from the Printer MIB supply description column (.43.11.1.1.6), and the
    ''' level through GetSupplyAmount. A not-installed slot still costs all three queries. Color
    ''' comes from the fixed index table below, and so does Type for many indexes. Some indexes have
    ''' no branch, for example 23, 27–29 and 33, or 5 and 9 when the type is neither drum nor waste
    ''' toner. For those, the record is returned with none of its fields set here.
    ''' </summary>
    Public Function FujiGetSupplyData(ByVal Endereco As String, ByVal Comunidade As String, ByVal VerSNMP As String, ByVal MarkerSupplyIndex As Integer) As DeviceSuppliesData
        _logger.TraceLog("Inventorying:" & Endereco, "")

        Dim Resposta As New DeviceSuppliesData
        Dim bRet As String
        Dim bPerc As Integer
        'Recupera o Tipo de Suprimento
        Dim SupplyType As String
        ' This string decides the not-installed branch below, and at indexes 5 and 9 it also
        ' decides which color applies.
        SupplyType = GetSupplyTypeFuji(Endereco, Comunidade, VerSNMP, MarkerSupplyIndex)
        'Recupera a descrição do suprimento no formato compatível com a Impressão no Relatório
        bRet = QueryValueText(Endereco, Comunidade, VerSNMP, "1.3.6.1.2.1.43.11.1.1.6.1." & MarkerSupplyIndex)

        'Recupera o Percentual de Utilização do Suprimento
        bPerc = Me.GetSupplyAmount(Endereco, Comunidade, VerSNMP, MarkerSupplyIndex)

        _logger.TraceLog("Inventorying:" & Endereco, "Supply Type: " & SupplyType & "(" & MarkerSupplyIndex)

        ' Not_Installed is GetSupplyTypeFuji's default for any type code outside its table; in
        ' that case the level and description already read are discarded.
        If SupplyType <> _dh.Not_Installed Then
            ' Na Fuji a recuperação do percentual de utilização o codificado somente para o cada tipo de suprimento
            If MarkerSupplyIndex.Equals(5) Then
                If SupplyType.Equals(_dh.Waste_Toner) Then
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = SupplyType
                    Resposta.Level = bPerc
                    Return Resposta
                ElseIf SupplyType.Equals(_dh.Drum_Photoconductor) Then
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = SupplyType
                    Resposta.Level = bPerc
                    Return Resposta
                End If
            End If
            If MarkerSupplyIndex.Equals(9) Then
                If SupplyType.Equals(_dh.Drum_Photoconductor) Then
                    Resposta.Color = _dh.Color_Cyan
                    Resposta.Description = bRet
                    Resposta.Type = SupplyType
                    Resposta.Level = bPerc
                    Return Resposta
                ElseIf SupplyType.Equals(_dh.Waste_Toner) Then
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = SupplyType
                    Resposta.Level = bPerc
                    Return Resposta
                End If
            End If

            ' Fixed index-to-color table. Example: index 14 yields Color_Yellow with Type forced
            ' to Developer, whatever the device reported. Indexes 10–22, 32 and 34–47 overwrite
            ' Type with a constant, while 1–4, 6–8, 24–26, 30 and 31 keep SupplyType.
            Select Case MarkerSupplyIndex
                Case 1
                    Resposta.Color = _dh.Color_Black
                    Resposta.Description = bRet
                    Resposta.Type = SupplyType
                    Resposta.Level = bPerc
                Case 2
                    Resposta.Color = _dh.Color_Yellow
                    Resposta.Description = bRet
                    Resposta.Type = SupplyType
                    Resposta.Level = bPerc
                Case 3
                    Resposta.Color = _dh.Color_Magenta
                    Resposta.Description = bRet
                    Resposta.Type = SupplyType
                    Resposta.Level = bPerc
                Case 4
                    Resposta.Color = _dh.Color_Cyan
                    Resposta.Description = bRet
                    Resposta.Type = SupplyType
                    Resposta.Level = bPerc
                Case 6
                    Resposta.Color = _dh.Color_Black
                    Resposta.Description = bRet
                    Resposta.Type = SupplyType
                    Resposta.Level = bPerc
                Case 7
                    Resposta.Color = _dh.Color_Yellow
                    Resposta.Description = bRet
                    Resposta.Type = SupplyType
                    Resposta.Level = bPerc
                Case 8
                    Resposta.Color = _dh.Color_Magenta
                    Resposta.Description = bRet
                    Resposta.Type = SupplyType
                    Resposta.Level = bPerc
                Case 10
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Second_Bias_Transfer_Roll
                    Resposta.Level = bPerc
                Case 11
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Transfer_Belt
                    Resposta.Level = bPerc
                Case 12
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Fuser
                    Resposta.Level = bPerc
                Case 13
                    Resposta.Color = _dh.Color_Black
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Developer
                    Resposta.Level = bPerc
                Case 14
                    Resposta.Color = _dh.Color_Yellow
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Developer
                    Resposta.Level = bPerc
                Case 15
                    Resposta.Color = _dh.Color_Magenta
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Developer
                    Resposta.Level = bPerc
                Case 16 'Cyan
                    Resposta.Color = _dh.Color_Cyan
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Developer
                    Resposta.Level = bPerc
                Case 17
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Transfer_Belt_Cleaner
                    Resposta.Level = bPerc
                Case 18
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Tray_1_Feed_Roller
                    Resposta.Level = bPerc
                Case 19
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Tray_2_Feed_Roller
                    Resposta.Level = bPerc
                Case 20
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Tray_3_Feed_Roller
                    Resposta.Level = bPerc
                Case 21
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Tray_4_Feed_Roller
                    Resposta.Level = bPerc
                Case 22
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Bypass_Tray_Feed_Roller
                    Resposta.Level = bPerc
                Case 24
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = SupplyType
                    Resposta.Level = bPerc
                Case 25
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = SupplyType
                    Resposta.Level = bPerc
                Case 26
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = SupplyType
                    Resposta.Level = bPerc
                ' Indexes 30 and 31 use Color_Black_K1 and Color_Black_K2, which are distinct from
                ' the Color_Black used at 1 and 6, so reports can tell these apart.
                Case 30
                    Resposta.Color = _dh.Color_Black_K1
                    Resposta.Description = bRet
                    Resposta.Type = SupplyType
                    Resposta.Level = bPerc
                Case 31
                    Resposta.Color = _dh.Color_Black_K2
                    Resposta.Description = bRet
                    Resposta.Type = SupplyType
                    Resposta.Level = bPerc
                Case 32
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.ChargeCorotron
                    Resposta.Level = bPerc
                Case 34
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Odor_Filter
                    Resposta.Level = bPerc
                Case 35
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.HCF1_Tray1_Feeder_Separator_Nudger_Roll
                    Resposta.Level = bPerc
                Case 36
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.HCF1_Tray2_Feeder_Separator_Nudger_Roll
                    Resposta.Level = bPerc
                Case 37
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.HCF2_Tray1_Feeder_Separator_Nudger_Roll
                    Resposta.Level = bPerc
                Case 38
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.HCF2_Tray2_Feeder_Separator_Nudger_Roll
                    Resposta.Level = bPerc
                Case 39
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.TransferModule
                    Resposta.Level = bPerc
                Case 40
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Fusing_and_Transfer_Module
                    Resposta.Level = bPerc
                Case 41
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Imaging_Unit_Kit
                    Resposta.Level = bPerc
                Case 42
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Tray_5_Feed_Roller
                    Resposta.Level = bPerc
                Case 43
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Tray_6_Feed_Roller
                    Resposta.Level = bPerc
                Case 44
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Suction_Filter
                    Resposta.Level = bPerc
                Case 45
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.DADF_Feeder_Roller
                    Resposta.Level = bPerc
                Case 46
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Toner
                    Resposta.Level = bPerc
                Case 47
                    Resposta.Color = _dh.Color_Na
                    Resposta.Description = bRet
                    Resposta.Type = _dh.Drum_Photoconductor
                    Resposta.Level = bPerc
            End Select
        Else
            ' Level 0 and the Not_Installed label as Description replace the queried values, so a
            ' missing slot still produces a complete record.
            Resposta.Type = _dh.Not_Installed
            Resposta.Level = 0
            Resposta.Color = _dh.Color_Na
            Resposta.Description = _dh.Not_Installed
        End If
        Return Resposta
    End Function
    ''' <summary>
    ''' Reads the Printer MIB supply type column (.43.11.1.1.2) for the index and maps its integer
    ''' code to a label. Codes 3 and 21 both map to Toner, so callers cannot tell them apart by the
    ''' result.
    ''' </summary>
    Public Function GetSupplyTypeFuji(ByVal Endereco As String, ByVal Comunidade As String, ByVal VerSNMP As String, ByVal MarkerSupplyIndex As Integer) As String
        ' Default for every type code not listed below; FujiGetSupplyData treats this value as the
        ' not-installed case.
        Dim Resultado As String = _dh.Not_Installed
        'Recupera o Tipo de Suprimento
        Select Case QueryValueInt(Endereco, Comunidade, VerSNMP, "1.3.6.1.2.1.43.11.1.1.2.1." & MarkerSupplyIndex)
            Case 1
                Resultado = _dh.Cleaning_Cartridge
            Case 3
                Resultado = _dh.Toner
            Case 4
                Resultado = _dh.Waste_Toner
            Case 9
                Resultado = _dh.Drum_Photoconductor
            Case 10
                Resultado = _dh.Developer
            Case 15
                Resultado = _dh.Fuser
            Case 18
                Resultado = _dh.Cleaner_Unit
            Case 20
                Resultado = _dh.Transfer_Unit
            Case 21
                Resultado = _dh.Toner ' Fusing and Transfer_Module
        End Select
        Return Resultado
    End Function


    ''' <summary>
    ''' Pure lookup with no device access: maps a counter position to the OID to query and to a Type
    ''' label. An index outside 1–37 returns a new DeviceCountersType with Name and Type left as its
    ''' constructor sets them. Type follows this table, not the trailing comments: 16 carries
    ''' TonerCartridgeSerialNumber, and 22, 28, 29 and 37 carry LIFECOUNT. The same OID appears at
    ''' 19 and 22, and again at 29 and 37.
    ''' </summary>
    Public Function FujiGetCounterName(ByVal index As Integer) As DeviceCountersType
        Dim Resultado As New DeviceCountersType

        Select Case index
            Case 1
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.5.101" 'LIFECOUNT
                Resultado.Type = "LIFECOUNT" '1
            Case 2
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.5.102" 'MNFCOUNT
                Resultado.Type = "LIFECOUNT"
            Case 3
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.5.1" 'GENCOUNT
                Resultado.Type = "LIFECOUNT"
            Case 4
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.20.1.5.101" 'AVGCOUNT
                Resultado.Type = "LIFECOUNT"
            Case 5
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.20.1.5.102" 'AVGCOUNTADF
                Resultado.Type = "LIFECOUNT"
            Case 6
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.20.1.5.1" 'AVGCOUNT2S
                Resultado.Type = "LIFECOUNT"
            Case 7
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.5.11" 'TOTALCOUNT
                Resultado.Type = "LIFECOUNT"
            Case 8
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.5.12" 'TOTALCOPYCOUNT
                Resultado.Type = "LIFECOUNT"
            Case 9
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.5.13" 'TOTALFAXCOUNT
                Resultado.Type = "LIFECOUNT"
            Case 10
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.5.14" 'TOTALPRTCOUNT
                Resultado.Type = "LIFECOUNT"
            Case 11
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.5.15" 'TOTALSCANCOUNT
                Resultado.Type = "LIFECOUNT"
            Case 12
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.5.16" 'REPTCOUNT
                Resultado.Type = "LIFECOUNT"
            Case 13
                ' Unlike every other entry, Name here is a plain label rather than a dotted OID.
                Resultado.Name = "TonerCartridgeSerialNumber"
                Resultado.Type = "TonerCartridgeSerialNumber"
            Case 14
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.9.1.1.3.1.1.1" 'PaperJam
                Resultado.Type = "LIFECOUNT"
            Case 15
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.5.21" 'PageCount 3 Color
                Resultado.Type = "LIFECOUNT"
            Case 16
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.5.22" 'ADFCOUNT
                Resultado.Type = "TonerCartridgeSerialNumber"
            Case 17
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.5.23" 'PICKCOUNT
                Resultado.Type = "LIFECOUNT"
            Case 18
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.5.24" 'DPCOUNT
                Resultado.Type = "LIFECOUNT"
            Case 19
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.1.1.10" 'Sun Color Drum S/N
                Resultado.Type = "TonerCartridgeSerialNumber"
            Case 20
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.1.1.12" 'Cyan Color Drum S/N
                Resultado.Type = "TonerCartridgeSerialNumber"
            Case 21
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.1.1.11" 'Magenta Color Drum S/N
                Resultado.Type = "TonerCartridgeSerialNumber"
            Case 22
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.1.1.10" 'DrumCartridgeSerialNumber
                Resultado.Type = "LIFECOUNT"
            Case 23
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.20.2.1.5.101" 'COPYAVG1S
                Resultado.Type = "LIFECOUNT"
            Case 24
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.20.2.1.5.102" 'COPYAVGADF
                Resultado.Type = "LIFECOUNT"
            Case 25
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.20.2.1.5.1" 'COPYAVG2S
                Resultado.Type = "LIFECOUNT"
            Case 26
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.20.3.1.5.101" 'PrtAvg1S
                Resultado.Type = "LIFECOUNT"
            Case 27
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.20.3.1.5.102" 'PRTAVGMSF
                Resultado.Type = "LIFECOUNT"
            Case 28
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.1.1.3" 'DrumCartridgeSerialNumber
                Resultado.Type = "LIFECOUNT"
            Case 29
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.1.1.4" 'TonerCartridgeSerialNumber
                Resultado.Type = "LIFECOUNT"
            Case 30
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.20.4.1.5.101" 'SCANAVG1S
                Resultado.Type = "LIFECOUNT"
            Case 31
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.20.4.1.5.102" 'SCANAVGADF
                Resultado.Type = "LIFECOUNT"
            Case 32
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.20.4.1.5.1" 'SCANAVG2S
                Resultado.Type = "LIFECOUNT"
            Case 33
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.20.5.1.5.101" 'FAXAVG1S
                Resultado.Type = "LIFECOUNT"
            Case 34
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.20.5.1.5.102" 'FAXAVGADF
                Resultado.Type = "LIFECOUNT"
            Case 35
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.2.20.5.1.5.1" 'FAXAVG2S
                Resultado.Type = "LIFECOUNT"
            Case 36
                ' Unlike the others, this entry points into the standard Printer MIB supply
                ' description column at supply 5, not into the enterprise subtree.
                Resultado.Name = "1.3.6.1.2.1.43.11.1.1.6.1.5" ' PRINT MODEL
                Resultado.Type = "LIFECOUNT"
            Case 37
                Resultado.Name = "1.3.6.1.4.1.367.3.2.1.1.1.4" 'TonerCartridgeSerialNumber
                Resultado.Type = "LIFECOUNT"
        End Select
        Return Resultado
    End Function

    ''' <summary>
    ''' Records one supply reading twice: as a CSV line in _detailLines and through
    ''' SaveSupplyLevel. The two take their fields in different orders.
    ''' </summary>
    Public Sub Suprimentos_Fuji(ByVal update As String, _
                                ByVal Modelo As String, _
                                ByVal DeviceSerial As String, _
                                ByVal Life As Integer, _
                                ByVal TotalColor As Integer, _
                                ByVal SupplyDescr As String, _
                                ByVal SupplySerial As String, _
                                ByVal SupplyPN As String, _
                                ByVal SupplyType As String, _
                                ByVal SupplyLevel As Integer, _
                                ByVal SupplyColor As String)

        'Registra a linha com as informações obtidas para fins de criação de série histórica

        Dim WritePage As Integer = Life
        ' Black and colorless supplies are tied to the lifetime count, and every other color uses
        ' the color count. Example: Life 12000, TotalColor 3000 and Color_Cyan give WritePage
        ' 3000. Or evaluates both sides, so SupplyColor must not be Nothing.
        If SupplyColor.Equals(_dh.Color_Black) Or SupplyColor.Equals(_dh.Color_Na) Then
            WritePage = Life
        Else
            WritePage = TotalColor
        End If

        ' Fields are joined with unquoted commas, so a comma inside any value shifts the columns
        ' for anything that splits this line. SaveInventoryReport later encrypts each line as a
        ' whole into SupplyList.
        _detailLines.Add(_deviceName & "," & _
                    _deviceSerial & "," & _
                    update & "," & _
                    DeviceSerial & "," & _
                    WritePage & "," & _
                    SupplyDescr & "," & _
                    SupplySerial & "," & _
                    SupplyPN & "," & _
                    SupplyType & "," & _
                    SupplyLevel & "," & _
                    SupplyColor)

        'Implanta as informações
        SaveSupplyLevel(_deviceName, _
                                _deviceSerial, _
                                update, _
                                Modelo, _
                                "GD", _
                                DeviceSerial, _
                                SupplyType, _
                                SupplyColor, _
                                SupplyDescr, _
                                WritePage, _
                                SupplySerial, _
                                SupplyLevel)

    End Sub
    ''' <summary>
    ''' Percent = current level (.43.11.1.1.9) divided by maximum capacity (.43.11.1.1.8), times
    ''' 100. CInt rounds ties to the nearest even integer. Example: 30 of 200 gives 15, and 1 of 8
    ''' gives 12.5, which rounds to 12.
    ''' </summary>
    Public Function GetSupplyAmount(ByVal Endereco As String, ByVal Comunidade As String, ByVal VerSNMP As String, ByVal MarkerSupplyIndex As Integer) As Integer
        Dim current_amount As Integer
        Dim total_amount As Integer
        Try
            total_amount = QueryValueInt(Endereco, Comunidade, VerSNMP, "1.3.6.1.2.1.43.11.1.1.8.1." & MarkerSupplyIndex)
            current_amount = QueryValueInt(Endereco, Comunidade, VerSNMP, "1.3.6.1.2.1.43.11.1.1.9.1." & MarkerSupplyIndex)

            ' In the Printer MIB, -3 means some supply remains and -2 means unknown. These values
            ' are returned unchanged so callers can tell them from a percentage. Any other value,
            ' including -1, goes through the division.
            If current_amount.Equals(-3) Then
                Return current_amount
            ElseIf current_amount.Equals(-2) Then
                Return current_amount
            Else
                ' The / operator works in Double, so a zero capacity gives Infinity or NaN. CInt
                ' rejects either with an exception, which is handled below.
                Return CInt(current_amount / total_amount * 100)
            End If
        Catch
            ' Any failure, including the zero-capacity case, returns 666, which differs from the
            ' -2 and -3 values passed through above.
            Return 666
        End Try

    End Function


    ''' <summary>
    ''' Appends every pending _errorLog entry to LogError\log_error.txt under the application
    ''' folder, creating the folder and file as needed. The size check runs before writing, so a
    ''' file above 10,240,000 bytes is deleted and restarted, and one batch can still push it past
    ''' that size. Exceptions are swallowed. _errorLog is cleared afterwards even if the write
    ''' failed, so entries are not retried.
    ''' </summary>
    Public Sub GravaLogError()
        Try

            Dim oW_Print As System.IO.StreamWriter
            Dim index As Integer

            'Verifica e cria a pasta de log caso não exista.
            Dim Caminho As Boolean = System.IO.Directory.Exists(My.Application.Info.DirectoryPath & "\LogError")
            If Caminho.Equals(False) Then
                System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\LogError")
            End If

            'Verifica o limite do arquivo de log
            Dim arquivo_log As New IO.FileInfo(My.Application.Info.DirectoryPath & "\LogError\log_error.txt")
            Caminho = arquivo_log.Exists
            If Caminho.Equals(True) Then
                If arquivo_log.Length > 10240000 Then
                    arquivo_log.Delete()
                End If
            End If

            'Verifica se o arquivo existe
            Caminho = IO.File.Exists(My.Application.Info.DirectoryPath & "\LogError\log_error.txt")
            If Caminho.Equals(False) Then
                ' A StreamWriter opened without append creates the file, and closing it at once
                ' leaves it empty, so the append step below finds it in place.
                oW_Print = New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\LogError\log_error.txt")
                oW_Print.Close()
            End If

            'Efetua a gravação do arquivo"
            If System.IO.File.Exists(My.Application.Info.DirectoryPath & "\LogError\log_error.txt") Then
                ' True opens the file in append mode, keeping lines from earlier calls; entries go
                ' out in the order they were added.
                oW_Print = New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\LogError\log_error.txt", True)
                For index = 0 To _errorLog.Count - 1
                    oW_Print.WriteLine(_errorLog.Item(index))
                Next
                oW_Print.Close()
            End If

        Catch
        End Try

        _errorLog.Clear()
    End Sub
    ''' <summary>
    ''' Follows the same steps as GravaLogError, but for LogError\log_run.txt with a 20,480,000-byte
    ''' threshold. It writes and clears the same _errorLog list, so whichever of the two runs first
    ''' consumes the pending entries.
    ''' </summary>
    Public Sub GravaLogRun()
        Try

            Dim oW_Print As System.IO.StreamWriter
            Dim index As Integer

            'Verifica e cria a pasta de log caso não exista.
            Dim Caminho As Boolean = System.IO.Directory.Exists(My.Application.Info.DirectoryPath & "\LogError")
            If Caminho.Equals(False) Then
                System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\LogError")
            End If

            'Verifica o limite do arquivo de log
            Dim arquivo_log As New IO.FileInfo(My.Application.Info.DirectoryPath & "\LogError\log_run.txt")
            Caminho = arquivo_log.Exists
            If Caminho.Equals(True) Then
                If arquivo_log.Length > 20480000 Then
                    arquivo_log.Delete()
                End If
            End If

            'Verifica se o arquivo existe
            Caminho = IO.File.Exists(My.Application.Info.DirectoryPath & "\LogError\log_run.txt")
            If Caminho.Equals(False) Then
                oW_Print = New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\LogError\log_run.txt")
                oW_Print.Close()
            End If

            'Efetua a gravação do arquivo"
            If System.IO.File.Exists(My.Application.Info.DirectoryPath & "\LogError\log_run.txt") Then
                oW_Print = New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\LogError\log_run.txt", True)
                For index = 0 To _errorLog.Count - 1
                    oW_Print.WriteLine(_errorLog.Item(index))
                Next
                oW_Print.Close()
            End If

        Catch
        End Try

        _errorLog.Clear()
    End Sub
    ''' <summary>
    ''' Encrypts text with a 16-byte key through RijndaelManaged and returns Base64. Key and IV are
    ''' derived from the constant passphrase and salt, so the same input gives the same output on
    ''' every call. Example: 10 characters give 20 bytes, which the default CBC mode with PKCS7
    ''' padding makes 32, and Base64 renders as 44 characters.
    ''' </summary>
    Public Function Cypher(ByVal Dado As Object) As String

        Dim Key As String = "<INVENTORY_KEY_PLACEHOLDER>"

        Dim SALT() As Byte = System.Text.Encoding.ASCII.GetBytes("<SALT_PLACEHOLDER>")
        Dim pdb As Rfc2898DeriveBytes = New Rfc2898DeriveBytes(Key, SALT)

        Dim AES As New System.Security.Cryptography.RijndaelManaged
        ' Each GetBytes call continues the same derived stream, so the IV is the 16 bytes that
        ' follow the key.
        AES.Key = pdb.GetBytes(16)
        AES.IV = pdb.GetBytes(16)

        ' GetBytes of UnicodeEncoding emits UTF-16 little-endian without a byte-order mark, two
        ' bytes per character.
        Dim Textobyte As Byte() = New System.Text.UnicodeEncoding().GetBytes(Dado)

        Dim Result As Byte()

        Using InStream As New System.IO.MemoryStream(Textobyte)
            Using ms As New System.IO.MemoryStream()
                ' In Read mode the CryptoStream encrypts as bytes are pulled from InStream.
                ' moveBytes drains it into ms, and the final read emits the padded last block, so
                ' ms.ToArray is complete before the Using blocks close.
                Using Cs As New System.Security.Cryptography.CryptoStream(InStream, AES.CreateEncryptor, System.Security.Cryptography.CryptoStreamMode.Read)
                    moveBytes(Cs, ms)
                    Result = ms.ToArray()
                End Using
            End Using
        End Using

        ' Base64 keeps the ciphertext printable, so each result fits on one text line in the
        ' output files and lists.
        Dim strtext As String = Convert.ToBase64String(Result)

        Return strtext
    End Function
    ''' <summary>
    ''' Copies fonte to destino in chunks until Read returns 0; the loop condition treats any
    ''' nonzero count as True. The array has 2049 elements because VB bounds are inclusive, and each
    ''' read asks for at most 2048 bytes.
    ''' </summary>
    Public Sub moveBytes(ByVal fonte As System.IO.Stream, ByVal destino As System.IO.Stream)
        Dim bytes(2048) As Byte
        Dim len As Integer = fonte.Read(bytes, 0, bytes.Length - 1)

        Do While len
            destino.Write(bytes, 0, len)
            len = fonte.Read(bytes, 0, bytes.Length - 1)
        Loop
    End Sub
    ''' <summary>
    ''' Builds the per-device inventory outputs. Unless an exception occurs first, ArquivoInventario
    ''' gets an encrypted nine-field summary. For a usable serial outside SITE_MGMT, it also writes
    ''' an encrypted 15-field line to UOUpdates and positive counter lines to UOCounter. On that
    ''' same path it refills CounterList and SupplyList from _reportLines and _detailLines, which it
    ''' reads as already filled.
    ''' </summary>
    Private Sub SaveInventoryReport(ByVal Regional As String, _
                                 ByVal UOCode As String, _
                                 ByVal DeviceMAC As String, _
                                 ByVal Manufactor As String, _
                                 ByVal model As String, _
                                 ByVal UOSerial As String, _
                                 ByVal Description As String, _
                                 ByVal GrayScale As String, _
                                 ByVal FullColor As String, _
                                 ByVal EmbededScan As String, _
                                 ByVal configuration As String, _
                                 ByVal DeviceName As String, _
                                 ByVal DeviceIP As String, _
                                 Optional ByVal ColumnInventorying As String = "", _
                                 Optional ByVal ColumnColorSplit As String = "")

        ' Cleared first, so a failure before the Cypher call below leaves it empty instead of
        ' holding the previous device's value.
        ArquivoInventario = String.Empty

        'Salva Modelo e Serial para permitir a comparação na gravação dos dados


        Me.PJA_Modelo = model
        Me.PJA_Serial = UOSerial

        Try

            If Not System.IO.Directory.Exists(My.Application.Info.DirectoryPath & "\UOUpdates") Then
                System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\UOUpdates")
            End If

            If Not System.IO.Directory.Exists(My.Application.Info.DirectoryPath & "\UOCounter") Then
                System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\UOCounter")
            End If
            If Not System.IO.Directory.Exists(My.Application.Info.DirectoryPath & "\UOSupplies") Then
                System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\UOSupplies")
            End If


        Catch ex As Exception
            ' A failure to create a folder is only traced and execution continues; a missing
            ' folder then shows up as a write failure in the second Try.
            _logger.TraceLog("saveMPSInforvetory", "Error:" & ex.Message)
        End Try



        ' The manufacturer is trimmed and upper-cased before matching, so " ricoh " selects
        ' RicohDirectAccounting. These calls run before, and independently of, the serial check
        ' below.
        If Manufactor.ToUpper.Trim.Equals("BROTHER") Then
            BrotherDirectAccounting(UOSerial, model, DeviceIP, DeviceName, ColumnInventorying)
        End If
        If Manufactor.ToUpper.Trim.Equals("RICOH") Then
            RicohDirectAccounting(UOSerial, model, DeviceIP, DeviceName, ColumnInventorying)
        End If
        Try


            ' Names follow Regional_UOCode_serial_yyyyMMddHHmm.txt, with underscores stripped from
            ' the serial so it adds no separators; for example, R1, 42 and AB_7 give R1_42_AB7_
            ' followed by the minute stamp. A second save for the same unit within the same minute
            ' reuses the name, and the StreamWriter overwrites the earlier file.
            Dim UOInfoFile2 As String = My.Application.Info.DirectoryPath & "\UOUpdates\" & Regional & "_" & UOCode & "_" & UOSerial.Replace("_", String.Empty) & "_" & Format(Date.Now, "yyyyMMddHHmm") & ".txt"
            Dim UOCounterFile As String = My.Application.Info.DirectoryPath & "\UOCounter\" & Regional & "_" & UOCode & "_" & UOSerial.Replace("_", String.Empty) & "_" & Format(Date.Now, "yyyyMMddHHmm") & ".txt"

            ' Built and encrypted before the serial check, so ArquivoInventario is set even for
            ' units whose files are not written.
            Me.ArquivoInventario = Cypher(Manufactor & _
                                          "," & model & _
                                          "," & UOSerial.Trim & _
                                          "," & Description & _
                                          "," & GrayScale & _
                                          "," & FullColor & _
                                          "," & EmbededScan & _
                                          "," & configuration & _
                                          "," & DeviceIP)

            'Salva dados no temp de updates
            If Not UOSerial = "N/D" And Not UOSerial = "Null" And Not UOSerial.Trim = String.Empty And Not Regional = SITE_MGMT Then


                ' Reached only when the serial is not "N/D", "Null" or blank and Regional differs
                ' from SITE_MGMT. The field order here is the column order of the UOUpdates file,
                ' and the two optional columns come last, empty when omitted.
                Dim textoarquivo As String = Regional & "," & _
                            UOCode & "," & _
                            DeviceMAC & "," & _
                            Manufactor & "," & _
                            model & "," & _
                            UOSerial.Trim & "," & _
                            Description & "," & _
                            GrayScale & "," & _
                            FullColor & "," & _
                            EmbededScan & "," & _
                            configuration & "," & _
                            DeviceName & "," & _
                            DeviceIP & "," & _
                            ColumnInventorying & "," & _
                            ColumnColorSplit

                'Grava Linha da Unidade no arquivo texto para ser processado posteriormente 

                Dim UODataWrite As New System.IO.StreamWriter(UOInfoFile2)
                ' The whole line is encrypted into one Base64 string and written without a
                ' trailing newline.
                Dim texto2 As String = Me.Cypher(textoarquivo)
                UODataWrite.Write(texto2)
                UODataWrite.Close()
                UODataWrite.Dispose()

                ' grava linha de contador
                Me.CounterList.Clear()
                ' CounterList and SupplyList are cleared only on this path; when the check above
                ' fails, they keep their previous contents. The counter file is created whenever
                ' _reportLines has entries, even if no line passes the filter.
                If Me._reportLines.Count > 0 Then
                    Using CounterDataWrite As New System.IO.StreamWriter(UOCounterFile)
                    Dim ip As Integer
                    For ip = 0 To Me._reportLines.Count - 1
                        Dim cellcounter() As String = Me._reportLines.Item(ip).ToString.Split(","c)
                        ' The seventh comma-separated field must parse as an integer. A
                        ' non-numeric value throws and ends the rest of the save through the Catch
                        ' below. Only lines whose value is above zero are kept.
                        Dim valorcounter As Integer = CInt(cellcounter(6))
                        If valorcounter > 0 Then
                            Me.CounterList.Add(Cypher(Me._reportLines.Item(ip)))
                            ' A kept line ends with a newline unless it is the last entry of
                            ' _reportLines, which is written without one.
                            If ip < Me._reportLines.Count - 1 Then
                                CounterDataWrite.WriteLine(Cypher(Me._reportLines.Item(ip)))
                            Else
                                CounterDataWrite.Write(Cypher(Me._reportLines.Item(ip)))
                            End If

                        End If


                    Next
                    CounterDataWrite.Close()
                    End Using

                End If

                Me.SupplyList.Clear()

                If Me._detailLines.Count > 0 Then
                    Dim suprimentoi As Integer
                    For suprimentoi = 0 To Me._detailLines.Count - 1
                        ' Each supply line from Suprimentos_Fuji is encrypted separately. Unlike
                        ' counters, no filter applies, and nothing is written to disk here.
                        Me.SupplyList.Add(Cypher(Me._detailLines.Item(suprimentoi)))
                    Next
                End If

            End If

        Catch ex As Exception
            ' Four entries are queued: the marker, a timestamp with a trailing comma, the
            ' timestamped message, and the marker again. GravaLogError then appends them to
            ' log_error.txt and empties _errorLog.
            Me._errorLog.Add("GrabInventoryData")
            Me._errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & ",")
            Me._errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " " & ex.Message)
            Me._errorLog.Add("GrabInventoryData")
            GravaLogError()
        End Try


    End Sub

#End Region

End Class

' Reads printer supply levels over SNMP and records each one twice: as a semicolon-separated line
' appended to _detailLines and through SaveSupplyLevel. QueryPrinterSupplies sends one Get for
' four fixed OIDs, takes vendor, model and a page count from the first three answers, and cuts
' four hex-coded levels out of the fourth answer string. The other three methods each send a Get
' for a caller-supplied description, element and level OID of one supply, and differ only in how
' they turn the answer into a level: a percentage that one vendor has inverted, a two-value
' status, or a second query through QueryValueInt. Each call opens and closes its own UdpTarget,
' and a failure while building one supply row is traced while the method still returns normally.
' SnmpException is handled differently: the first method writes a block to _errorLog and calls
' GravaLogError, while the other three only trace.
Imports SnmpSharpNet

Partial Public Class [GetData]


#Region " Suplies_Numbers "

    ''' <summary>
    ''' Reads one device's vendor, model, page count and a single packed supplies string in one
    ''' request, then decodes toner, drum, laser and fuser levels from that string, writing one row
    ''' per supply that decodes.
    ''' </summary>
    Private Sub QueryPrinterSupplies(ByVal strIPAddress As String, ByVal strCommunity As String, ByVal intVersion As String)
        Try
            'Declare Snmp parameters
            Dim oCommunity As OctetString = New OctetString(strCommunity)
            Dim oAgentparam As AgentParameters = New AgentParameters(oCommunity)

            Dim Vendor As String
            ' This method formats its own stamp from the current time, so all four rows it writes
            ' share the same stamp.
            Dim Stamp As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim Model As String
            Dim Result As Object

            ' SnmpV1 = 0 | SnmpV2 = 1 | SnmpV3 = 3
            Select Case intVersion.ToUpper.Trim
                ' The version text is trimmed and upper-cased first, so " v2" selects Ver2. Text
                ' that matches no Case leaves the AgentParameters default version in place, and
                ' Result is only set later by Request.
                Case "V1"
                    oAgentparam.Version = SnmpVersion.Ver1
                    Result = New SnmpV1Packet
                Case "V2"
                    oAgentparam.Version = SnmpVersion.Ver2
                    Result = New SnmpV2Packet
                Case "V3"
                    oAgentparam.Version = SnmpVersion.Ver3
                    Result = New SnmpV3Packet
            End Select
            ' The target is port 161 with a 2000 ms timeout and one retry. Failures that
            ' SnmpSharpNet reports as SnmpException go to the outer Catch.
            Dim oUdptarget As UdpTarget = New UdpTarget(New IpAddress(strIPAddress), 161, 2000, 1)
            Dim oPdu As Pdu = New Pdu(PduType.Get)

            ' Replies are read back by position: index 0 feeds Vendor, 1 Model, 2 copias and 3
            ' Supplies_Data. The order of these four Add calls must match those reads.
            oPdu.VbList.Add(ResourceStrings.GetString(82412720))
            oPdu.VbList.Add(ResourceStrings.GetString(82392063))
            oPdu.VbList.Add(ResourceStrings.GetString(82439184))
            oPdu.VbList.Add(ResourceStrings.GetString(82391884))

            Try
                ' Finally closes the socket whether Request returns or throws. Result is declared
                ' Object, so the .Pdu.VbList reads below are late-bound and resolved at run time.
                Result = oUdptarget.Request(oPdu, oAgentparam)
            Finally
                oUdptarget.Close()
            End Try

            Vendor = Result.Pdu.VbList(0).Value.ToString
            Model = Result.Pdu.VbList(1).Value.ToString

            ' CInt needs a numeric string here. A non-numeric value throws an exception that is
            ' not an SnmpException, so it leaves this method before any supply row is written.
            Dim copias As Integer = CInt(Result.Pdu.VbList(2).Value.ToString)
            Dim Supplies_Data As String = Result.Pdu.VbList(3).Value.ToString

            ' Every row saved by this method gets this same family value, whatever the device
            ' answered.
            Dim Family As String = ResourceStrings.GetString(82408263)

            Dim Supply_Name As String
            Dim Supply_Level As Integer
            Dim Supply_Color As String

            Dim Supply_Desc_part_number As String
            Dim Supply_Part_Ref As String
            Dim Supply_part_number As String
            ' Each supply has its own Try, so a missing marker or a failed save for one supply is
            ' traced and the next supply is still tried. The four blocks differ only in supply
            ' name, description string, color and the marker searched for.
            Try
                Supply_Desc_part_number = ResourceStrings.GetString(82391830)
                Supply_Part_Ref = String.Empty
                Supply_part_number = String.Empty
                Supply_Name = _dh.Toner
                ' This cuts 20 characters starting at the marker, keeps characters 15 to 19,
                ' removes the filler string, reads the rest as hex and divides by 100. For
                ' example, "2710" is 10000 and gives 100. "00FA" is 250, which gives 2.5, and CInt
                ' rounds that to the even 2. If the marker is missing (IndexOf returns -1) or
                ' fewer than 20 characters follow it, this throws, and the Catch traces it and
                ' skips the toner row.
                Supply_Level = CInt(Convert.ToInt32(Supplies_Data.Substring(Supplies_Data.IndexOf(ResourceStrings.GetString(82392312)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                Supply_Color = _dh.Color_Black

                ' The line has eleven semicolon-separated fields in a fixed order, and a value
                ' containing a semicolon would shift every later field. The line is added before
                ' SaveSupplyLevel, so if the save throws, the Catch traces the error and leaves
                ' the line in _detailLines with no saved row.
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & Stamp & ";" _
                          & Model & ";" & copias & ";" & Supply_Desc_part_number & ";" & Supply_Part_Ref & ";" & Supply_part_number & ";" _
                          & Supply_Name & ";" & Supply_Level & ";" & Supply_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, Stamp, Vendor, Family, Model, Supply_Name, Supply_Color, _
                                Supply_Desc_part_number, copias, Supply_Part_Ref, Supply_Level)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Vendor & ResourceStrings.GetString(82413855) & Model, ex.Message)
            End Try

            ' The drum level uses the same 20-character slice, characters 15 to 19 and
            ' hex-divided-by-100 rule as the toner, but it searches for its own marker string.
            Try
                Supply_Name = _dh.Drum_Photoconductor
                Supply_Desc_part_number = ResourceStrings.GetString(82392307)
                Supply_Part_Ref = String.Empty
                Supply_Color = _dh.Color_Black
                Supply_part_number = String.Empty
                Supply_Level = CInt(Convert.ToInt32(Supplies_Data.Substring(Supplies_Data.IndexOf(ResourceStrings.GetString(82392291)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)

                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & Stamp & ";" _
                          & Model & ";" & copias & ";" & Supply_Desc_part_number & ";" & Supply_Part_Ref & ";" & Supply_part_number & ";" _
                          & Supply_Name & ";" & Supply_Level & ";" & Supply_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, Stamp, Vendor, Family, Model, Supply_Name, Supply_Color, _
                                Supply_Desc_part_number, copias, Supply_Part_Ref, Supply_Level)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Vendor & ResourceStrings.GetString(82413855) & Model, ex.Message)
            End Try

            ' Laser and fuser rows are written with Color_Na rather than black, and both take the
            ' same page count copias as the other two rows.
            Try
                Supply_Name = _dh.Laser
                Supply_Desc_part_number = ResourceStrings.GetString(82392282)
                Supply_Part_Ref = String.Empty
                Supply_Color = _dh.Color_Na
                Supply_part_number = String.Empty
                Supply_Level = CInt(Convert.ToInt32(Supplies_Data.Substring(Supplies_Data.IndexOf(ResourceStrings.GetString(82392269)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)

                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & Stamp & ";" _
                          & Model & ";" & copias & ";" & Supply_Desc_part_number & ";" & Supply_Part_Ref & ";" & Supply_part_number & ";" _
                          & Supply_Name & ";" & Supply_Level & ";" & Supply_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, Stamp, Vendor, Family, Model, Supply_Name, Supply_Color, _
                                Supply_Desc_part_number, copias, Supply_Part_Ref, Supply_Level)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Vendor & ResourceStrings.GetString(82413855) & Model, ex.Message)
            End Try

            Try
                Supply_Name = _dh.Fuser
                Supply_Desc_part_number = ResourceStrings.GetString(82392260)
                Supply_Part_Ref = String.Empty
                Supply_Color = _dh.Color_Na
                Supply_part_number = String.Empty
                Supply_Level = CInt(Convert.ToInt32(Supplies_Data.Substring(Supplies_Data.IndexOf(ResourceStrings.GetString(82392247)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)

                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & Stamp & ";" _
                          & Model & ";" & copias & ";" & Supply_Desc_part_number & ";" & Supply_Part_Ref & ";" & Supply_part_number & ";" _
                          & Supply_Name & ";" & Supply_Level & ";" & Supply_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, Stamp, Vendor, Family, Model, Supply_Name, Supply_Color, _
                                Supply_Desc_part_number, copias, Supply_Part_Ref, Supply_Level)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Vendor & ResourceStrings.GetString(82413855) & Model, ex.Message)
            End Try

        Catch ex As SnmpException

            ' The error block is opened and closed by the same resource string, and each inner
            ' line is prefixed with the current time formatted by a resource pattern.
            ' GravaLogError is called only after the whole block has been added.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392238))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strIPAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Records one supply whose level OID already answers as a number, using the caller's OIDs,
    ''' names, vendor, model, serial and stamp. It chooses the black or color counter by the
    ''' supply's color.
    ''' </summary>
    Private Sub QueryPercentSupply(ByVal strIPAddress As String, ByVal strCommunity As String, ByVal intVersion As String, ByVal strStamp As String, _
                                   ByVal intCounterBlack As Integer, ByVal intCounterColor As Integer, ByVal strOID_Description As String, ByVal strOID_Element As String, _
                                   ByVal strOID_Level As String, ByVal strSupplyName As String, ByVal strColor As String, ByVal strVendor As String, _
                                   ByVal strFamily As String, ByVal strSerialNumber As String, ByVal strModel As String)
        Try
            'Declare Snmp parameters
            Dim oCommunity As OctetString = New OctetString(strCommunity)
            Dim oAgentparam As AgentParameters = New AgentParameters(oCommunity)

            ' The stamp comes from the caller, so rows written in one pass can carry the same
            ' time, unlike QueryPrinterSupplies, which formats its own.
            Dim Stamp As String = strStamp
            Dim Result As Object
            Dim Counter As Integer
            Dim Supply_Level As Integer
            Dim Supply_Name As String
            Dim Supply_Color As String
            Dim Supply_Part_Ref As String
            Dim Supply_Desc_part_number As String

            ' SnmpV1 = 0 | SnmpV2 = 1 | SnmpV3 = 3
            Select Case intVersion.ToUpper.Trim
                Case "V1"
                    oAgentparam.Version = SnmpVersion.Ver1
                    Result = New SnmpV1Packet
                Case "V2"
                    oAgentparam.Version = SnmpVersion.Ver2
                    Result = New SnmpV2Packet
                Case "V3"
                    oAgentparam.Version = SnmpVersion.Ver3
                    Result = New SnmpV3Packet
            End Select
            Dim oUdptarget As UdpTarget = New UdpTarget(New IpAddress(strIPAddress), 161, 2000, 1)
            Dim oPdu As Pdu = New Pdu(PduType.Get)
            ' These three Add calls fix reply positions 0, 1 and 2. This method reads position 0
            ' for the description and position 2 for the level.
            oPdu.VbList.Add(strOID_Description)
            oPdu.VbList.Add(strOID_Element)
            oPdu.VbList.Add(strOID_Level)

            Try
                Result = oUdptarget.Request(oPdu, oAgentparam)
            Finally
                oUdptarget.Close()
            End Try

            ' Or evaluates all three comparisons. Black, black K2 or N/A take intCounterBlack, and
            ' any other color takes intCounterColor. A Nothing strColor throws here, outside the
            ' inner Try, and that exception is not an SnmpException.
            If strColor.Equals(_dh.Color_Black) Or strColor.Equals(_dh.Color_Black_K2) Or strColor.Equals(_dh.Color_Na) Then
                Counter = intCounterBlack
            Else
                Counter = intCounterColor
            End If

            ' Cleared before the Try so that, if reading index 0 fails, the Catch traces an empty
            ' description rather than a stale one.
            Supply_Desc_part_number = String.Empty
            Try
                Supply_Desc_part_number = Result.Pdu.VbList(0).Value.ToString
                Dim Supply_part_number As String = String.Empty
                Supply_Part_Ref = String.Empty
                Supply_Name = strSupplyName
                Supply_Color = strColor
                ' For example, "45" becomes 45, then 0.45 after the division, then 45 after
                ' multiplying back, and CInt rounds to the nearest integer, so the level equals
                ' the integer read. "-3" stays -3. Non-numeric text throws, and the Catch traces
                ' it without writing a row.
                Supply_Level = CInt(CInt(Result.Pdu.VbList(2).Value.ToString) / 100 * 100)

                ' And evaluates both sides. For the matching vendor, every supply except the one
                ' named by the second resource string is inverted, so 30 becomes 70 and -3 becomes
                ' 103.
                If strVendor.Equals(ResourceStrings.GetString(82424131)) And Supply_Name <> ResourceStrings.GetString(82397875) Then
                    Supply_Level = 100 - Supply_Level
                End If

                ' The fields are device name, serial, stamp, model, counter, description,
                ' reference, part number, supply name, level and color. Reference and part number
                ' are always empty here, and the line is added before SaveSupplyLevel runs.
                _detailLines.Add(_deviceName & ";" & strSerialNumber & ";" & Stamp & ";" _
                          & strModel & ";" & Counter & ";" & Supply_Desc_part_number & ";" & Supply_Part_Ref & ";" & Supply_part_number & ";" _
                          & Supply_Name & ";" & Supply_Level & ";" & Supply_Color)
                SaveSupplyLevel(_deviceName, strSerialNumber, Stamp, strVendor, strFamily, strModel, Supply_Name, Supply_Color, _
                                Supply_Desc_part_number, Counter, Supply_Part_Ref, Supply_Level)
            Catch ex As Exception
                ' Three trace entries share one heading built from vendor and model: the first
                ' carries description and color, the second vendor and model, the third the
                ' exception message.
                _logger.TraceLog(ResourceStrings.GetString(82438982) & strVendor & ResourceStrings.GetString(82413855) & strModel, ResourceStrings.GetString(82438937) & Supply_Desc_part_number & ResourceStrings.GetString(82414465) & strColor)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & strVendor & ResourceStrings.GetString(82413855) & strModel, ResourceStrings.GetString(82439418) & strVendor & ResourceStrings.GetString(82414465) & strModel)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & strVendor & ResourceStrings.GetString(82413855) & strModel, ex.Message)
            End Try

        Catch ex As SnmpException

            ' SNMP failures here are only traced. Nothing goes to _errorLog and GravaLogError is
            ' not called, so the caller carries on with its next supply.
            _logger.TraceLog(ResourceStrings.GetString(82408284), ResourceStrings.GetString(82439368) & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Same request, counter choice and row format as QueryPercentSupply, but it turns the level
    ''' answer into one of two fixed values instead of a percentage.
    ''' </summary>
    Private Sub QueryStatusSupply(ByVal strIPAddress As String, ByVal strCommunity As String, ByVal intVersion As String, ByVal strStamp As String, _
                                  ByVal intCounterBlack As Integer, ByVal intCounterColor As Integer, ByVal strOID_Description As String, ByVal strOID_Element As String, _
                                  ByVal strOID_Level As String, ByVal strSupplyName As String, ByVal strColor As String, ByVal strVendor As String, _
                                  ByVal strFamily As String, ByVal strSerialNumber As String, ByVal strModel As String)
        Try
            'Declare Snmp parameters
            Dim oCommunity As OctetString = New OctetString(strCommunity)
            Dim oAgentparam As AgentParameters = New AgentParameters(oCommunity)

            Dim Stamp As String = strStamp
            Dim Result As Object
            Dim Counter As Integer
            Dim Supply_Level As Integer
            Dim Supply_Name As String
            Dim Supply_Color As String
            Dim Supply_Part_Ref As String
            Dim Supply_Desc_part_number As String

            ' SnmpV1 = 0 | SnmpV2 = 1 | SnmpV3 = 3
            Select Case intVersion.ToUpper.Trim
                Case "V1"
                    oAgentparam.Version = SnmpVersion.Ver1
                    Result = New SnmpV1Packet
                Case "V2"
                    oAgentparam.Version = SnmpVersion.Ver2
                    Result = New SnmpV2Packet
                Case "V3"
                    oAgentparam.Version = SnmpVersion.Ver3
                    Result = New SnmpV3Packet
            End Select
            Dim oUdptarget As UdpTarget = New UdpTarget(New IpAddress(strIPAddress), 161, 2000, 1)
            Dim oPdu As Pdu = New Pdu(PduType.Get)
            oPdu.VbList.Add(strOID_Description)
            oPdu.VbList.Add(strOID_Element)
            oPdu.VbList.Add(strOID_Level)

            Try
                Result = oUdptarget.Request(oPdu, oAgentparam)
            Finally
                oUdptarget.Close()
            End Try

            If strColor.Equals(_dh.Color_Black) Or strColor.Equals(_dh.Color_Black_K2) Or strColor.Equals(_dh.Color_Na) Then
                Counter = intCounterBlack
            Else
                Counter = intCounterColor
            End If

            Supply_Desc_part_number = String.Empty
            Try
                Supply_Desc_part_number = Result.Pdu.VbList(0).Value.ToString
                Dim Supply_part_number As String = String.Empty
                Supply_Part_Ref = String.Empty
                Supply_Name = strSupplyName
                Supply_Color = strColor
                ' The answer must be an integer string, or CInt throws and the Catch traces it
                ' without writing a row.
                Supply_Level = CInt(Result.Pdu.VbList(2).Value.ToString)

                ' Only -3 maps to 99; every other reading, such as 0, 50 or -2, maps to 1. No
                ' value in between is ever stored.
                If Not Supply_Level = -3 Then
                    Supply_Level = 1
                Else
                    Supply_Level = 99
                End If

                _detailLines.Add(_deviceName & ";" & strSerialNumber & ";" & Stamp & ";" _
                          & strModel & ";" & Counter & ";" & Supply_Desc_part_number & ";" & Supply_Part_Ref & ";" & Supply_part_number & ";" _
                          & Supply_Name & ";" & Supply_Level & ";" & Supply_Color)
                SaveSupplyLevel(_deviceName, strSerialNumber, Stamp, strVendor, strFamily, strModel, Supply_Name, Supply_Color, _
                                Supply_Desc_part_number, Counter, Supply_Part_Ref, Supply_Level)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82438982) & strVendor & ResourceStrings.GetString(82413855) & strModel, ResourceStrings.GetString(82438937) & Supply_Desc_part_number & ResourceStrings.GetString(82414465) & strColor)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & strVendor & ResourceStrings.GetString(82413855) & strModel, ResourceStrings.GetString(82439418) & strVendor & ResourceStrings.GetString(82414465) & strModel)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & strVendor & ResourceStrings.GetString(82413855) & strModel, ex.Message)
            End Try

        Catch ex As SnmpException

            _logger.TraceLog(ResourceStrings.GetString(82408284), ResourceStrings.GetString(82439368) & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Same request, counter choice and row format as QueryPercentSupply, but the level is taken
    ''' from a separate QueryValueInt call rather than from this reply.
    ''' </summary>
    Private Sub QueryCountedSupply(ByVal strIPAddress As String, ByVal strCommunity As String, ByVal intVersion As String, ByVal strStamp As String, _
                                   ByVal intCounterBlack As Integer, ByVal intCounterColor As Integer, ByVal strOID_Description As String, ByVal strOID_Element As String, _
                                   ByVal strOID_Level As String, ByVal strSupplyName As String, ByVal strColor As String, ByVal strVendor As String, _
                                   ByVal strFamily As String, ByVal strSerialNumber As String, ByVal strModel As String)
        Try
            'Declare Snmp parameters
            Dim oCommunity As OctetString = New OctetString(strCommunity)
            Dim oAgentparam As AgentParameters = New AgentParameters(oCommunity)

            Dim Stamp As String = strStamp
            Dim Result As Object
            Dim Counter As Integer
            Dim Supply_Level As Integer
            Dim Supply_Name As String
            Dim Supply_Color As String
            Dim Supply_Part_Ref As String
            Dim Supply_Desc_part_number As String

            ' SnmpV1 = 0 | SnmpV2 = 1 | SnmpV3 = 3
            Select Case intVersion.ToUpper.Trim
                Case "V1"
                    oAgentparam.Version = SnmpVersion.Ver1
                    Result = New SnmpV1Packet
                Case "V2"
                    oAgentparam.Version = SnmpVersion.Ver2
                    Result = New SnmpV2Packet
                Case "V3"
                    oAgentparam.Version = SnmpVersion.Ver3
                    Result = New SnmpV3Packet
            End Select
            Dim oUdptarget As UdpTarget = New UdpTarget(New IpAddress(strIPAddress), 161, 2000, 1)
            Dim oPdu As Pdu = New Pdu(PduType.Get)
            oPdu.VbList.Add(strOID_Description)
            oPdu.VbList.Add(strOID_Element)
            oPdu.VbList.Add(strOID_Level)

            Try
                Result = oUdptarget.Request(oPdu, oAgentparam)
            Finally
                oUdptarget.Close()
            End Try

            If strColor.Equals(_dh.Color_Black) Or strColor.Equals(_dh.Color_Black_K2) Or strColor.Equals(_dh.Color_Na) Then
                Counter = intCounterBlack
            Else
                Counter = intCounterColor
            End If

            Supply_Desc_part_number = String.Empty
            Try
                ' Only the description at index 0 is used from this reply. Position 2, requested
                ' with the same level OID, is not read.
                Supply_Desc_part_number = Result.Pdu.VbList(0).Value.ToString
                Dim Supply_part_number As String = String.Empty
                Supply_Part_Ref = String.Empty
                Supply_Name = strSupplyName
                Supply_Color = strColor
                ' Issues a second request to the same address, community and version for
                ' strOID_Level. Whatever that call throws is caught by the Catch below, which
                ' traces it and writes no row.
                Supply_Level = QueryValueInt(strIPAddress, strCommunity, intVersion, strOID_Level)

                _detailLines.Add(_deviceName & ";" & strSerialNumber & ";" & Stamp & ";" _
                          & strModel & ";" & Counter & ";" & Supply_Desc_part_number & ";" & Supply_Part_Ref & ";" & Supply_part_number & ";" _
                          & Supply_Name & ";" & Supply_Level & ";" & Supply_Color)
                SaveSupplyLevel(_deviceName, strSerialNumber, Stamp, strVendor, strFamily, strModel, Supply_Name, Supply_Color, _
                                Supply_Desc_part_number, Counter, Supply_Part_Ref, Supply_Level)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82438982) & strVendor & ResourceStrings.GetString(82413855) & strModel, ResourceStrings.GetString(82438937) & Supply_Desc_part_number & ResourceStrings.GetString(82414465) & strColor)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & strVendor & ResourceStrings.GetString(82413855) & strModel, ResourceStrings.GetString(82439418) & strVendor & ResourceStrings.GetString(82414465) & strModel)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & strVendor & ResourceStrings.GetString(82413855) & strModel, ex.Message)
            End Try

        Catch ex As SnmpException

            _logger.TraceLog(ResourceStrings.GetString(82408284), ResourceStrings.GetString(82439368) & ex.Message)

        End Try

    End Sub

#End Region

End Class

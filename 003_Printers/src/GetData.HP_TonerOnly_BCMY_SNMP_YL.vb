' Two public methods each poll one printer with a single SNMP Get of five variables, turn the
' answers into text and a percentage, and record one result. Both follow the same path: they build
' agent parameters from the community and version text, send the request over UDP, and close the
' target. They then read the response variables by position. Each appends one separator-joined row
' to the shared _detailLines list and then passes a subset of the same values to SaveSupplyLevel.
' Failures are written through _logger, keyed by model and serial, and neither method rethrows.
Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData


#Region "Declarations"

#Region "Module Variables"

#End Region

#End Region

#Region "Methods"

#Region "Public Methods"

    ''' <summary>
    ''' Records a toner reading whose type comes from _dh.Toner and whose colour comes from
    ''' _dh.Color_Yellow; ColorCounter is the counter written to both the row and the log.
    ''' </summary>
    Public Sub HP_TonerOnly_BCMY_SNMP_YL(ByVal Endereco As String, ByVal Comunidade As String, ByVal VerSNMP As String, _
                                             ByVal Revenda As String, ByVal Cliente As String, _
                                             ByVal Modelo As String, ByVal DeviceSerial As String, _
                                             ByVal MonoCounter As Integer, ByVal ColorCounter As Integer)

        Dim objResponse As Object
        Dim UDPTarget As SnmpSharpNet.UdpTarget
        Dim Pdu As SnmpSharpNet.Pdu
        Dim VV As String = String.Empty
        Dim BK As String = String.Empty
        Dim NA As String = String.Empty
        Dim VR As String
        Dim VB As SnmpSharpNet.AgentParameters
        Dim DV As String = String.Empty
        Dim SD As String = String.Empty
        Dim DF As Integer = 0

        ' This lookup sits outside both Try blocks, so any exception it raises goes to the caller;
        ' RR is passed unchanged to SaveSupplyLevel.
        Dim RR As String = ResourceStrings.GetString(82433432)

        Try

            Dim community As New SnmpSharpNet.OctetString(Comunidade)
            VB = New AgentParameters(community)
            ' The timestamp is taken once, so the row and the log carry the same moment. Format
            ' applies the pattern under the current culture, whose date and time separators
            ' replace "/" and ":".
            VR = Format(DateTime.Now, "MM/dd/yyyy HH:mm:ss")

            ' The version text is upper-cased and trimmed first, so " v2 " selects version 2; any
            ' other text falls into the empty Case Else and leaves the version as the parameters
            ' were constructed.
            Select Case VerSNMP.ToUpper.Trim
                Case "V1"
                    VB.Version = SnmpVersion.Ver1
                    objResponse = New SnmpV1Packet
                Case "V2"
                    VB.Version = SnmpVersion.Ver2
                    objResponse = New SnmpV2Packet
                Case "V3"
                    VB.Version = SnmpVersion.Ver3
                    objResponse = New SnmpV3Packet
                Case Else
            End Select

            'Cria Objeto Principal
            Dim Agent As New SnmpSharpNet.IpAddress(Endereco)
            ' The arguments are peer, port 161 (the standard SNMP agent port), a 2000 ms timeout
            ' and one retry.
            UDPTarget = New SnmpSharpNet.UdpTarget(Agent, 161, 2000, 1)
            Pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            ' The order of these five Add calls fixes the indexes read below, from VbList(0) for
            ' the first to VbList(4) for the fifth. The second and third identifiers are the same
            ' ones HP_Fuser requests.
            Pdu.VbList.Add(ResourceStrings.GetString(82442932))
            Pdu.VbList.Add(ResourceStrings.GetString(82373273))
            Pdu.VbList.Add(ResourceStrings.GetString(82373226))
            Pdu.VbList.Add(ResourceStrings.GetString(82442902))
            Pdu.VbList.Add(ResourceStrings.GetString(82442856))
            'Utiliza Request
            Try
                ' Finally closes the target even when Request throws; that exception then reaches
                ' the outer Catch, not the inner one.
                objResponse = UDPTarget.Request(Pdu, VB)
            Finally
                UDPTarget.Close()
            End Try

            Try

                ' objResponse is typed Object, so .Pdu and .VbList are resolved at run time; a
                ' missing member or index throws inside this inner Try.
                BK = objResponse.Pdu.VbList(0).Value.ToString

                ' Five resource strings are stripped from the second variable's text before
                ' HexToString converts it; the third variable gets the same cleanup.
                VV = HexToString(objResponse.Pdu.VbList(1).Value.ToString.Replace(ResourceStrings.GetString(82396542), _
                                    String.Empty).Replace(ResourceStrings.GetString(82396521), _
                                    String.Empty).Replace(ResourceStrings.GetString(82368270), _
                                    String.Empty).Replace(ResourceStrings.GetString(82372857), _
                                    String.Empty).Replace(ResourceStrings.GetString(82412121), _
                                    String.Empty))

                ' An exact match with either resource string blanks VV, so that value reaches the
                ' row as an empty field.
                If VV.Equals(ResourceStrings.GetString(82373180)) = True Or VV.Equals(ResourceStrings.GetString(82386035)) = True Then
                    VV = String.Empty
                End If

                ' DV holds the third variable. In the row it comes before VV, and SaveSupplyLevel
                ' receives DV but not VV.
                DV = HexToString(objResponse.Pdu.VbList(2).Value.ToString.Replace(ResourceStrings.GetString(82396542), _
                                    String.Empty).Replace(ResourceStrings.GetString(82396521), _
                                    String.Empty).Replace(ResourceStrings.GetString(82368270), _
                                    String.Empty).Replace(ResourceStrings.GetString(82372857), _
                                    String.Empty).Replace(ResourceStrings.GetString(82412121), _
                                    String.Empty))

                ' SD and NA are taken from _dh, not from the device; they label the reading rather
                ' than measure it.
                SD = _dh.Toner
                'Cor
                NA = _dh.Color_Yellow
                ' "/" divides as Double, and the assignment then rounds to Integer. With a fifth
                ' value of 30 and a fourth of 120, 30 / 120 * 100 gives 25; 1 and 3 give 33.33…,
                ' stored as 33. A zero fourth value yields an infinite or NaN quotient whose
                ' conversion throws, as does non-numeric text, so no row is added.
                DF = CInt(objResponse.Pdu.VbList(4).Value.ToString) / CInt(objResponse.Pdu.VbList(3).Value.ToString) * 100

                'Adiciona somente 1 informação no ArrayList()
                _detailLines.Add(Revenda & ResourceStrings.GetString(82438990) & Cliente & ResourceStrings.GetString(82438990) & VR & ResourceStrings.GetString(82438990) & _
                          DeviceSerial & ResourceStrings.GetString(82438990) & ColorCounter & ResourceStrings.GetString(82438990) & _
                          BK & ResourceStrings.GetString(82438990) & DV & ResourceStrings.GetString(82438990) & _
                          VV & ResourceStrings.GetString(82438990) & SD & ResourceStrings.GetString(82438990) & DF & ResourceStrings.GetString(82438990) & NA)

                'Grava LOG Resultados
                Call SaveSupplyLevel(Revenda, Cliente, VR, Modelo, RR, DeviceSerial, SD, NA, _
                             BK, ColorCounter, DV, DF)

            Catch ex As Exception
                ' BK and NA may still be empty here when the failure came before they were
                ' set. If SaveSupplyLevel failed, the row has already been added.
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82438937) & BK & ResourceStrings.GetString(82414465) & NA)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82439418) & Modelo & ResourceStrings.GetString(82414465) & DeviceSerial)
                ' ex.Message is the only entry that records the actual cause; the two entries
                ' above use fixed text plus identifiers.
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ex.Message)
            End Try

        Catch ex As Exception
            ' This Catch is reached when the parameters, address, request or close fail before any
            ' response is read, so nothing is added to _detailLines on this path.
            _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82373028))
            _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82439418) & Modelo & ResourceStrings.GetString(82414465) & DeviceSerial)
            _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Records a fuser reading: the type comes from _dh.Fuser, the colour from _dh.Color_Na, and
    ''' MonoCounter is the counter. The request path matches the toner method; only the first,
    ''' fourth and fifth identifiers differ.
    ''' </summary>
    Public Sub HP_Fuser(ByVal Endereco As String, ByVal Comunidade As String, ByVal VerSNMP As String, _
                                             ByVal Revenda As String, ByVal Cliente As String, _
                                             ByVal Modelo As String, ByVal DeviceSerial As String, _
                                             ByVal MonoCounter As Integer, ByVal ColorCounter As Integer)

        Dim objResponse As Object
        Dim UDPTarget As SnmpSharpNet.UdpTarget
        Dim Pdu As SnmpSharpNet.Pdu
        Dim SD As String = String.Empty
        Dim BK As String = String.Empty
        Dim NA As String = String.Empty
        Dim VB As SnmpSharpNet.AgentParameters
        Dim DV As String = String.Empty
        Dim DF As Integer = 0
        Dim VV As String = String.Empty
        Dim VR As String

        ' As in the toner method, this lookup is outside both Try blocks, so its exceptions reach
        ' the caller.
        Dim RR As String = ResourceStrings.GetString(82433432)

        Try

            Dim community As New SnmpSharpNet.OctetString(Comunidade)
            VB = New AgentParameters(community)
            VR = Format(DateTime.Now, "MM/dd/yyyy HH:mm:ss")

            Select Case VerSNMP.ToUpper.Trim
                Case "V1"
                    VB.Version = SnmpVersion.Ver1
                    objResponse = New SnmpV1Packet
                Case "V2"
                    VB.Version = SnmpVersion.Ver2
                    objResponse = New SnmpV2Packet
                Case "V3"
                    VB.Version = SnmpVersion.Ver3
                    objResponse = New SnmpV3Packet
                Case Else
            End Select

            'Cria Objeto Principal
            Dim Agent As New SnmpSharpNet.IpAddress(Endereco)
            UDPTarget = New SnmpSharpNet.UdpTarget(Agent, 161, 2000, 1)
            Pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            ' The order of these Add calls fixes the VbList indexes used below, from 0 to 4.
            Pdu.VbList.Add(ResourceStrings.GetString(82442826))
            Pdu.VbList.Add(ResourceStrings.GetString(82373273))
            Pdu.VbList.Add(ResourceStrings.GetString(82373226))
            Pdu.VbList.Add(ResourceStrings.GetString(82442754))
            Pdu.VbList.Add(ResourceStrings.GetString(82443236))
            'Utiliza Request
            Try
                ' Finally closes the target whether or not Request throws; that exception goes to
                ' the outer Catch.
                objResponse = UDPTarget.Request(Pdu, VB)
            Finally
                UDPTarget.Close()
            End Try

            Try

                ' Commas in the first value are turned into spaces here, which the toner method
                ' does not do.
                BK = objResponse.Pdu.VbList(0).Value.ToString.Replace(","c, " "c)

                ' Here the second variable goes to SD and the third to VV, the reverse of the
                ' toner method. The row still puts the third variable's text before the second's.
                ' SaveSupplyLevel receives the type, counter, third variable and percentage in the
                ' same positions as the toner call.
                SD = HexToString(objResponse.Pdu.VbList(1).Value.ToString.Replace(ResourceStrings.GetString(82396542), _
                                    String.Empty).Replace(ResourceStrings.GetString(82396521), _
                                    String.Empty).Replace(ResourceStrings.GetString(82368270), _
                                    String.Empty).Replace(ResourceStrings.GetString(82372857), _
                                    String.Empty).Replace(ResourceStrings.GetString(82412121), _
                                    String.Empty))

                ' An exact match with either resource string leaves SD empty in the row.
                If SD.Equals(ResourceStrings.GetString(82373180)) = True Or SD.Equals(ResourceStrings.GetString(82386035)) = True Then
                    SD = String.Empty
                End If

                VV = HexToString(objResponse.Pdu.VbList(2).Value.ToString.Replace(ResourceStrings.GetString(82396542), _
                                    String.Empty).Replace(ResourceStrings.GetString(82396521), _
                                    String.Empty).Replace(ResourceStrings.GetString(82368270), _
                                    String.Empty).Replace(ResourceStrings.GetString(82372857), _
                                    String.Empty).Replace(ResourceStrings.GetString(82412121), _
                                    String.Empty))

                DV = _dh.Fuser
                'Cor
                NA = _dh.Color_Na
                ' The computation matches the toner method: fifth divided by fourth, times 100,
                ' rounded to Integer. A zero or non-numeric value throws and skips both the row
                ' and SaveSupplyLevel.
                DF = CInt(objResponse.Pdu.VbList(4).Value.ToString) / CInt(objResponse.Pdu.VbList(3).Value.ToString) * 100


                'Adiciona somente 1 informação no ArrayList()
                _detailLines.Add(Revenda & ResourceStrings.GetString(82438990) & Cliente & ResourceStrings.GetString(82438990) & VR & ResourceStrings.GetString(82438990) & _
                          DeviceSerial & ResourceStrings.GetString(82438990) & MonoCounter & ResourceStrings.GetString(82438990) & _
                          BK & ResourceStrings.GetString(82438990) & VV & ResourceStrings.GetString(82438990) & _
                          SD & ResourceStrings.GetString(82438990) & DV & ResourceStrings.GetString(82438990) & DF & ResourceStrings.GetString(82438990) & NA)

                'Grava LOG Resultados
                Call SaveSupplyLevel(Revenda, Cliente, VR, Modelo, RR, DeviceSerial, DV, NA, _
                             BK, MonoCounter, VV, DF)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82438937) & BK & ResourceStrings.GetString(82414465) & NA)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82439418) & Modelo & ResourceStrings.GetString(82414465) & DeviceSerial)
                ' Only this entry keeps the exception text; if SaveSupplyLevel was what failed,
                ' the row above has already been added.
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ex.Message)
            End Try

        Catch ex As Exception
            ' Reached before any response is read, so no row exists for this device on this path.
            _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82373028))
            _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82439418) & Modelo & ResourceStrings.GetString(82414465) & DeviceSerial)
            _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ex.Message)
        End Try

    End Sub

#End Region


#End Region

End Class

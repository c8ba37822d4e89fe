' Polls one printer over SNMP and turns its readings into report lines, supply samples, an XML
' write, an inventory save and refreshed alert lists, in three variants. Each of the three private
' readers runs the same sequence: clear the shared _reportLines, read text and integer values
' through QueryValueText and QueryValueInt using keys taken from ResourceStrings, map the agent
' status text, append labelled lines, call ReadSnmpSample once per supply, then WriteXMLData and
' SaveInventoryReport, and finally set Alertas and Eventos. The variants differ in the report type
' text, which keys they read, how counters are combined and which supplies are sampled. Errors are
' collected in the shared _errorLog and written out by GravaLogError.
Option Explicit On
Option Strict On

Imports SnmpSharpNet

Imports TorneRo.Resources.Library

Partial Public Class GetData

#Region "Declarações das variáveis"

#End Region

#Region "Métodos ou Funções públicas"

#End Region

#Region "Métodos ou Funções privadas"
    ''' <param name="p_iAddress">Endereço da Impressora</param>
    ''' <param name="p_Comunidade">Nome da Comunidade SNMP</param>
    ''' <param name="p_Versao">Versão do SNMP</param>
    Private Sub ReadAllSupplies(ByVal p_iAddress As String, ByVal p_Comunidade As String, ByVal p_Versao As String)
        ' Only SnmpSharpNet.SnmpException is caught by this outer Try. Any other exception raised
        ' by the queries, the line building or the sampling leaves the method to its caller, while
        ' failures in WriteXMLData or SaveInventoryReport are caught by the inner Try further
        ' down.
        Try

            Dim Modelo As String
            Dim Fuser_nivel As Integer
            Dim infoDate As String
            Dim type As String
            Dim infoTime As String
            Dim Total_nivel As Integer
            Dim Status As String
            Dim Status_D As String
            Dim funser2 As Integer
            Dim funser3 As Integer
            Dim Prod As String
            Dim bypass_Tray_1_Feed_Roller As Integer
            Dim funser1 As Integer
            Dim Modello As Integer
            Dim Digit_Dieta As Integer
            Dim Digit_Dieta_S As Integer
            Dim Digit_Dieta_N As Integer
            Dim Black_nivel_S As Integer
            Dim Black_nivel_N As Integer
            Dim Black_nivel_T As Integer
            Dim hostTarget As OctetString
            Dim aparam As AgentParameters

            hostTarget = New OctetString(p_Comunidade)
            aparam = New AgentParameters(hostTarget)

            ' These two texts are not used inside this method; they are forwarded unchanged as the
            ' last two arguments of SaveInventoryReport.
            Dim l_TonerLevelTreatment As String = ResourceStrings.GetString(82443000)
            Dim l_TonerNewQty As String = ResourceStrings.GetString(82437233)

            ' Date.Now is read separately for the date and the time text, so the two come from two
            ' clock reads. infoDate goes into every report line and is passed to WriteXMLData and
            ' SaveInventoryReport, while infoTime is passed only to ReadSnmpSample.
            infoDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            infoTime = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' _reportLines is a class-level list shared by all three readers. Clearing it first
            ' means the list holds only this pass's lines. type is passed unchanged to every
            ' ReadSnmpSample, WriteXMLData and SaveInventoryReport call below.
            _reportLines.Clear()
            type = ResourceStrings.GetString(82384381)

            ' Each QueryValueText call is a separate SNMP request to p_iAddress with the given
            ' community and version. Modelo becomes the model field of every report line and
            ' sample. Color_Modello, Cor_Existe and status_E are used only as arguments of
            ' SaveInventoryReport.
            Modelo = Me.QueryValueText(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82387172))
            Dim Color_Modello As String = Me.QueryValueText(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82390491))
            Dim Cor_Existe As String = Me.QueryValueText(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82393683))
            Dim status_E As String = Me.QueryValueText(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82442456))
            Status_D = Me.QueryValueText(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82442432))
            Dim Mod_ADF As String = Me.QueryValueText(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82436187))
            Dim PF As String = Me.QueryValueText(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82436163))

            Status = String.Empty

            ' Status stays String.Empty when Status_D matches none of the four compared values,
            ' and that empty string is what SaveInventoryReport receives. The one value tested by the outer
            ' If gets its own text in the Else branch.
            If Status_D <> ResourceStrings.GetString(82437027) Then
                If Status_D = ResourceStrings.GetString(82437019) Then
                    Status = ResourceStrings.GetString(82436983)
                ElseIf Status_D = ResourceStrings.GetString(82437011) Then
                    Status = ResourceStrings.GetString(82436965)
                ElseIf Status_D = ResourceStrings.GetString(82437003) Then
                    Status = ResourceStrings.GetString(82436958)
                ElseIf Status_D = ResourceStrings.GetString(82436995) Then
                    Status = ResourceStrings.GetString(82436943)
                End If
            Else
                Status = ResourceStrings.GetString(82436987)
            End If

            ' Prod is the same resource text that each ReadSnmpSample call below passes literally;
            ' here it goes to WriteXMLData and SaveInventoryReport.
            Prod = ResourceStrings.GetString(82390056)
            ' Versao and Fuser_nivel are read with the same key in two separate requests. Versao
            ' appears only in the non-mono branch of the report.
            Dim Versao As Integer = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82387596))

            bypass_Tray_1_Feed_Roller = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82387831))

            funser1 = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82387746))
            funser2 = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82388767))
            funser3 = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82387789))

            Dim Waste_Toner_nivel As Integer = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82394065))

            ' Weighs the second counter twice: with funser2 = 3 and funser3 = 4 the result is 3 *
            ' 2 + 4 = 10. Reported only in the non-mono branch.
            Dim fuser_kit_nivel As Integer = funser2 * 2 + funser3

            ' Same weighting as the fuser kit, for example bypass_Tray_1_Feed_Roller = 5 and
            ' funser1 = 2 give 5 * 2 + 2 = 12.
            Dim roller_kit_nivel As Integer = bypass_Tray_1_Feed_Roller * 2 + funser1

            ' Fuser_nivel is used in more places than any other reading: a report line, both
            ' numeric arguments of every ReadSnmpSample call and the last argument of
            ' _deviceEvents.GetDeviceAlerts.
            Fuser_nivel = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82387596))
            Modello = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82388094))

            ' With the example values above this is 3 + 4 = 7. The mono branch overwrites it, so
            ' only the non-mono report carries this sum.
            Total_nivel = funser2 + funser3

            Dim Compatibilidade As Integer = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82387216))

            Digit_Dieta = 0

            Digit_Dieta_S = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82394039))
            Digit_Dieta_N = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82393999))

            ' Sum of the two readings, for example 120 + 30 = 150. Digit_Dieta and both of its
            ' parts are written only in the mono branch.
            Digit_Dieta = Digit_Dieta_S + Digit_Dieta_N

            ' The branch is chosen by comparing the upper-cased _deviceName with a resource text
            ' through String.Equals, which is an ordinal comparison. The case of the device name
            ' is therefore ignored, but the resource text must itself be upper case for a match to
            ' be possible.
            Dim iMono As Boolean = Me._deviceName.ToUpper.Equals(ResourceStrings.GetString(82393292))
            ' The mono branch adds nine lines and the other branch adds eleven. Both share the
            ' first three readings, and the line added after the If brings the totals to ten and
            ' twelve.
            If iMono Then

                Black_nivel_S = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82393856))
                Black_nivel_N = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82394329))
                Black_nivel_T = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82394302))

                ' Replaces the earlier funser sum with the three black readings, for example 100 +
                ' 50 + 25 = 175.
                Total_nivel = Black_nivel_S
                Total_nivel = Total_nivel + Black_nivel_N
                Total_nivel = Total_nivel + Black_nivel_T

                ' Every report line has the same layout: device name, separator, serial,
                ' separator, infoDate, separator, model, then a per-reading label text and the
                ' value. The same separator resource is used at all three positions, and CStr
                ' makes the Integer-to-String conversion explicit as Option Strict On requires.
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82436922) + CStr(Fuser_nivel))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82443894) + CStr(Modello))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82443870) + CStr(Total_nivel))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82437538) + CStr(Digit_Dieta))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82394401) + CStr(Digit_Dieta_S))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82394379) + CStr(Digit_Dieta_N))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82394151) + CStr(Black_nivel_S))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82394612) + CStr(Black_nivel_N))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82394565) + CStr(Black_nivel_T))

            Else

                ' This branch repeats the first three mono lines with the same labels, then adds
                ' the raw counters, the waste toner reading and the two weighted kit values.
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82436922) + CStr(Fuser_nivel))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82443894) + CStr(Modello))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82443870) + CStr(Total_nivel))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82388777) + CStr(Versao))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82388976) + CStr(bypass_Tray_1_Feed_Roller))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82388944) + CStr(funser1))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82388912) + CStr(funser2))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82388887) + CStr(funser3))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82388490) + CStr(Waste_Toner_nivel))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82388822) + CStr(fuser_kit_nivel))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82388842) + CStr(roller_kit_nivel))

            End If

            ' Added after either branch, so it is always the last report line.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modelo + ResourceStrings.GetString(82437485) + CStr(Compatibilidade))

            ' Eleven samples are taken whatever the branch above: four toner colours, four drum
            ' colours, then waste toner, fuser and ADF kit with Color_Na. Each call passes its own
            ' three resource keys, a _dh category and colour, and Fuser_nivel in both numeric
            ' positions.
            ReadSnmpSample(p_iAddress, p_Comunidade, p_Versao, infoTime, Fuser_nivel, Fuser_nivel, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, type, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ReadSnmpSample(p_iAddress, p_Comunidade, p_Versao, infoTime, Fuser_nivel, Fuser_nivel, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, type, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ReadSnmpSample(p_iAddress, p_Comunidade, p_Versao, infoTime, Fuser_nivel, Fuser_nivel, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, type, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ReadSnmpSample(p_iAddress, p_Comunidade, p_Versao, infoTime, Fuser_nivel, Fuser_nivel, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, type, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ReadSnmpSample(p_iAddress, p_Comunidade, p_Versao, infoTime, Fuser_nivel, Fuser_nivel, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, type, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ReadSnmpSample(p_iAddress, p_Comunidade, p_Versao, infoTime, Fuser_nivel, Fuser_nivel, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, type, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ReadSnmpSample(p_iAddress, p_Comunidade, p_Versao, infoTime, Fuser_nivel, Fuser_nivel, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, type, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ReadSnmpSample(p_iAddress, p_Comunidade, p_Versao, infoTime, Fuser_nivel, Fuser_nivel, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, type, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ReadSnmpSample(p_iAddress, p_Comunidade, p_Versao, infoTime, Fuser_nivel, Fuser_nivel, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, type, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ReadSnmpSample(p_iAddress, p_Comunidade, p_Versao, infoTime, Fuser_nivel, Fuser_nivel, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Fuser, _dh.Color_Na, type, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ReadSnmpSample(p_iAddress, p_Comunidade, p_Versao, infoTime, Fuser_nivel, Fuser_nivel, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.ADF_Maintenance_Kit, _dh.Color_Na, type, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)

            ' WriteXMLData runs before SaveInventoryReport, so if it throws, the save is skipped
            ' for this pass. Either failure is logged and written out, and execution then
            ' continues to the alert refresh.
            Try

                WriteXMLData(p_iAddress, p_Comunidade, p_Versao, Prod, type, Modelo, infoDate)

                ' Status is the mapped text from above and may be empty. The two String.Empty
                ' arguments fill the same slots in all three readers.
                SaveInventoryReport(_deviceName, _deviceSerial, infoDate, Prod, type, Modelo, Color_Modello, status_E, Status, String.Empty, String.Empty, p_iAddress, Cor_Existe, l_TonerLevelTreatment, l_TonerNewQty)

            Catch theException As Exception

                ' Each error entry is framed by the same resource line before and after. The
                ' middle lines carry a timestamp taken when the error is logged, not infoDate.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + theException.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' The log is written out straight after the entry is added, so a later failure in
                ' the same pass produces a second, separate entry.
                Me.GravaLogError()

            End Try

            ' Runs even when the inner Try logged a failure. An SnmpException raised here is
            ' caught by the outer Catch after the XML and inventory data have already been
            ' written.
            Me.Alertas = Me.GetDeviceAlerts(p_iAddress, p_Comunidade, p_Versao)
            ' The device-events reader also receives the model, name, serial and Fuser_nivel, so
            ' it depends on the readings taken above.
            Me.Eventos = _deviceEvents.GetDeviceAlerts(p_iAddress, p_Comunidade, p_Versao, Modelo, _deviceName, _deviceSerial, Fuser_nivel)

        Catch excp As SnmpSharpNet.SnmpException
            ' Any SnmpException from the queries above lands here. A failure before the writers
            ' means WriteXMLData and SaveInventoryReport are not called for this pass, while _reportLines
            ' keeps the lines added before the failure.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + p_iAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + excp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            ' The entry records p_iAddress as well as the message, because the device name and
            ' serial alone may not say which request failed.
            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Another variant of the same flow with fewer readings and no derived values. It uses a
    ''' different report type key and a different toner-level-treatment text from the other two
    ''' readers, reports six raw integer readings, takes four supply samples, and uses Versioin
    ''' where ReadAllSupplies uses Fuser_nivel.
    ''' </summary>
    Private Sub ReadConsumables(ByVal iAddress As String, ByVal comunidade As String, ByVal pVersao As String)
        Try
            Dim Mode As String
            Dim Versioin As Integer
            Dim infoDate As String
            Dim type As String
            Dim Status As String
            Dim Agent_Status As String
            Dim infoTime As String
            Dim produc As String

            Dim l_TonerLevelTreatment As String = ResourceStrings.GetString(82439336)
            Dim l_TonerNewQty As String = ResourceStrings.GetString(82437233)

            infoDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            infoTime = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' The shared report list is cleared before any query, just as in the other readers, so
            ' a failure below leaves only this pass's partial lines.
            _reportLines.Clear()
            type = ResourceStrings.GetString(82384356)

            ' Mode plays the part of Modelo: it becomes the model field of every line and sample
            ' and is passed to both writers and to the events reader.
            Mode = Me.QueryValueText(iAddress, comunidade, pVersao, ResourceStrings.GetString(82387172))

            Dim Modell_Col_Mono As String = Me.QueryValueText(iAddress, comunidade, pVersao, ResourceStrings.GetString(82390491))
            Dim Color_Version As String = Me.QueryValueText(iAddress, comunidade, pVersao, ResourceStrings.GetString(82394469))
            ' Cor_Existe here is read with the key the other readers use for status_E and is
            ' passed in that same SaveInventoryReport slot. Color_Version fills the slot the other readers
            ' give Cor_Existe.
            Dim Cor_Existe As String = Me.QueryValueText(iAddress, comunidade, pVersao, ResourceStrings.GetString(82442456))
            Agent_Status = Me.QueryValueText(iAddress, comunidade, pVersao, ResourceStrings.GetString(82442432))
            Dim Mod_ADF As String = Me.QueryValueText(iAddress, comunidade, pVersao, ResourceStrings.GetString(82436187))
            Dim PF As String = Me.QueryValueText(iAddress, comunidade, pVersao, ResourceStrings.GetString(82436163))

            Status = String.Empty

            ' The mapping keys match those of the other two readers, so the same agent text yields
            ' the same Status in every variant.
            If Agent_Status <> ResourceStrings.GetString(82437027) Then
                If Agent_Status = ResourceStrings.GetString(82437019) Then
                    Status = ResourceStrings.GetString(82436983)
                ElseIf Agent_Status = ResourceStrings.GetString(82437011) Then
                    Status = ResourceStrings.GetString(82436965)
                ElseIf Agent_Status = ResourceStrings.GetString(82437003) Then
                    Status = ResourceStrings.GetString(82436958)
                ElseIf Agent_Status = ResourceStrings.GetString(82436995) Then
                    Status = ResourceStrings.GetString(82436943)
                End If
            Else
                Status = ResourceStrings.GetString(82436987)
            End If

            ' Versioin and Modell are read with the same key in two separate requests. Versioin
            ' also feeds both numeric arguments of every sample and the events reader.
            Versioin = QueryValueInt(iAddress, comunidade, pVersao, ResourceStrings.GetString(82387072))
            Dim Modell As Integer = QueryValueInt(iAddress, comunidade, pVersao, ResourceStrings.GetString(82387072))
            Dim Waste_Toner_nivel As Integer = QueryValueInt(iAddress, comunidade, pVersao, ResourceStrings.GetString(82390956))
            Dim black_toner_nivel As Integer = QueryValueInt(iAddress, comunidade, pVersao, ResourceStrings.GetString(82390876))
            Dim cyan_toner_nivel As Integer = QueryValueInt(iAddress, comunidade, pVersao, ResourceStrings.GetString(82386978))
            ' Read with the key that ReadAllSupplies uses for Compatibilidade, and reported below
            ' under the same label as that reading.
            Dim magenta_toner_nivel As Integer = QueryValueInt(iAddress, comunidade, pVersao, ResourceStrings.GetString(82387216))

            produc = ResourceStrings.GetString(82390056)

            ' Six lines of raw readings with no sums. The label keys are the same ones the other
            ' readers use, paired here with different readings.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Mode + ResourceStrings.GetString(82436922) + CStr(Versioin))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Mode + ResourceStrings.GetString(82388777) + CStr(Modell))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Mode + ResourceStrings.GetString(82388490) + CStr(Waste_Toner_nivel))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Mode + ResourceStrings.GetString(82388976) + CStr(black_toner_nivel))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Mode + ResourceStrings.GetString(82388944) + CStr(cyan_toner_nivel))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Mode + ResourceStrings.GetString(82437485) + CStr(magenta_toner_nivel))

            ' Four samples, all with Versioin in both numeric positions: toner black, waste toner,
            ' drum black and fuser. The key triples are the first four triples used by
            ' ReadAllSupplies, in the same order.
            ReadSnmpSample(iAddress, comunidade, pVersao, infoTime, Versioin, Versioin, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, type, ResourceStrings.GetString(82390056), _deviceSerial, Mode)
            ReadSnmpSample(iAddress, comunidade, pVersao, infoTime, Versioin, Versioin, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, type, ResourceStrings.GetString(82390056), _deviceSerial, Mode)
            ReadSnmpSample(iAddress, comunidade, pVersao, infoTime, Versioin, Versioin, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Drum_Photoconductor, _dh.Color_Black, type, ResourceStrings.GetString(82390056), _deviceSerial, Mode)
            ReadSnmpSample(iAddress, comunidade, pVersao, infoTime, Versioin, Versioin, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Fuser, _dh.Color_Na, type, ResourceStrings.GetString(82390056), _deviceSerial, Mode)

            ' The failure handling matches ReadAllSupplies: a WriteXMLData exception skips
            ' SaveInventoryReport, and both are logged without stopping the alert refresh.
            Try
                WriteXMLData(iAddress, comunidade, pVersao, produc, type, Mode, infoDate)

                SaveInventoryReport(_deviceName, _deviceSerial, infoDate, produc, type, Mode, Modell_Col_Mono, Cor_Existe, Status, String.Empty, String.Empty, iAddress, Color_Version, l_TonerLevelTreatment, l_TonerNewQty)

            Catch theException As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + theException.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                Me.GravaLogError()

            End Try

            ' Versioin is the numeric value handed to the events reader in this variant.
            Me.Alertas = Me.GetDeviceAlerts(iAddress, comunidade, pVersao)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(iAddress, comunidade, pVersao, Mode, _deviceName, _deviceSerial, Versioin)

        Catch excp As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + iAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + excp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            Me.GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' A third variant that reports raw counters and two weighted kit values without a mono/colour
    ''' split. It samples the four toner colours and the waste toner only, uses
    ''' bypass_Tray_1_Feed_Roller where ReadAllSupplies uses Fuser_nivel, and otherwise follows the
    ''' same clear, query, report, sample, write and alert sequence.
    ''' </summary>
    Private Sub ReadPageCounters2(ByVal p_iAddress As String, ByVal p_Comunidade As String, ByVal p_Versao As String)
        Try

            Dim Modello As String
            Dim bypass_Tray_1_Feed_Roller As Integer
            Dim infoDate As String
            Dim type As String
            Dim Status As String
            Dim infoTime As String
            Dim Status_D As String
            Dim Prod As String
            Dim XaC1 As Integer
            Dim XaC2 As Integer
            Dim XaC3 As Integer
            Dim XaC As Integer
            Dim hostTarget As OctetString
            Dim aparam As AgentParameters

            hostTarget = New OctetString(p_Comunidade)
            aparam = New AgentParameters(hostTarget)

            ' Same toner-level-treatment and new-quantity texts as ReadAllSupplies, forwarded only
            ' to SaveInventoryReport.
            Dim l_TonerLevelTreatment As String = ResourceStrings.GetString(82443000)
            Dim l_TonerNewQty As String = ResourceStrings.GetString(82437233)

            infoDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            infoTime = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            ' A type key distinct from both other readers, so the downstream writers can tell this
            ' report kind apart.
            type = ResourceStrings.GetString(82384332)
            Modello = Me.QueryValueText(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82387172))
            Dim Color_Modello As String = Me.QueryValueText(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82390491))
            Dim Cor_Existe As String = Me.QueryValueText(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82393683))
            Dim status_E As String = Me.QueryValueText(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82442456))
            Status_D = Me.QueryValueText(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82442432))
            Dim Mod_ADF As String = Me.QueryValueText(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82436187))
            Dim PF As String = Me.QueryValueText(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82436163))

            Status = String.Empty

            ' The status mapping here is identical to that of the other two readers, including the
            ' empty result when Status_D matches none of the compared values.
            If Status_D <> ResourceStrings.GetString(82437027) Then
                If Status_D = ResourceStrings.GetString(82437019) Then
                    Status = ResourceStrings.GetString(82436983)
                ElseIf Status_D = ResourceStrings.GetString(82437011) Then
                    Status = ResourceStrings.GetString(82436965)
                ElseIf Status_D = ResourceStrings.GetString(82437003) Then
                    Status = ResourceStrings.GetString(82436958)
                ElseIf Status_D = ResourceStrings.GetString(82436995) Then
                    Status = ResourceStrings.GetString(82436943)
                End If
            Else
                Status = ResourceStrings.GetString(82436987)
            End If

            Prod = ResourceStrings.GetString(82390056)

            ' Read with its own key, unlike ReadAllSupplies. The value is reported first and also
            ' drives every sample and the events reader below.
            bypass_Tray_1_Feed_Roller = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82387018))

            XaC1 = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82393936))
            XaC2 = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82394869))
            XaC3 = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82394829))
            ' The four counters are read separately. The two kit values below weigh XaC3 and XaC1
            ' twice.
            XaC = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82394789))

            Dim Waste_Toner_nivel As Integer = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82394749))

            ' For example XaC3 = 2 and XaC = 9 give 2 * 2 + 9 = 13.
            Dim fuser_kit_nivel As Integer = XaC3 * 2 + XaC

            ' For example XaC1 = 4 and XaC2 = 1 give 4 * 2 + 1 = 9.
            Dim roller_kit_nivel As Integer = XaC1 * 2 + XaC2

            ' Read with the key ReadAllSupplies uses for Compatibilidade, and reported as the last
            ' line under that reading's label.
            Dim Fuser_nivel As Integer = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82387216))

            Dim Digit_Dieta As Integer = 0

            Dim Digit_Dieta_S As Integer = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82394039))
            Dim Digit_Dieta_N As Integer = QueryValueInt(p_iAddress, p_Comunidade, p_Versao, ResourceStrings.GetString(82393999))

            Digit_Dieta = Digit_Dieta_S + Digit_Dieta_N

            ' Nine lines, each with the same name, serial, date and model prefix as the other
            ' readers. Only the label and value differ.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modello + ResourceStrings.GetString(82388777) + CStr(bypass_Tray_1_Feed_Roller))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modello + ResourceStrings.GetString(82388976) + CStr(XaC1))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modello + ResourceStrings.GetString(82388944) + CStr(XaC2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modello + ResourceStrings.GetString(82388912) + CStr(XaC3))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modello + ResourceStrings.GetString(82388887) + CStr(XaC))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modello + ResourceStrings.GetString(82388490) + CStr(Waste_Toner_nivel))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modello + ResourceStrings.GetString(82388822) + CStr(fuser_kit_nivel))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modello + ResourceStrings.GetString(82388842) + CStr(roller_kit_nivel))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + infoDate + ResourceStrings.GetString(82438990) + Modello + ResourceStrings.GetString(82437485) + CStr(Fuser_nivel))

            ' Five samples with bypass_Tray_1_Feed_Roller in both numeric positions: toner black,
            ' cyan, magenta and yellow, then waste toner with Color_Na. These use the same key
            ' triples as the matching ReadAllSupplies calls.
            ReadSnmpSample(p_iAddress, p_Comunidade, p_Versao, infoTime, bypass_Tray_1_Feed_Roller, bypass_Tray_1_Feed_Roller, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, type, ResourceStrings.GetString(82390056), _deviceSerial, Modello)
            ReadSnmpSample(p_iAddress, p_Comunidade, p_Versao, infoTime, bypass_Tray_1_Feed_Roller, bypass_Tray_1_Feed_Roller, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, type, ResourceStrings.GetString(82390056), _deviceSerial, Modello)
            ReadSnmpSample(p_iAddress, p_Comunidade, p_Versao, infoTime, bypass_Tray_1_Feed_Roller, bypass_Tray_1_Feed_Roller, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, type, ResourceStrings.GetString(82390056), _deviceSerial, Modello)
            ReadSnmpSample(p_iAddress, p_Comunidade, p_Versao, infoTime, bypass_Tray_1_Feed_Roller, bypass_Tray_1_Feed_Roller, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, type, ResourceStrings.GetString(82390056), _deviceSerial, Modello)
            ReadSnmpSample(p_iAddress, p_Comunidade, p_Versao, infoTime, bypass_Tray_1_Feed_Roller, bypass_Tray_1_Feed_Roller, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, type, ResourceStrings.GetString(82390056), _deviceSerial, Modello)

            ' As in the other readers, either writer's exception is logged here and execution
            ' carries on to the alert refresh.
            Try

                WriteXMLData(p_iAddress, p_Comunidade, p_Versao, Prod, type, Modello, infoDate)

                SaveInventoryReport(_deviceName, _deviceSerial, infoDate, Prod, type, Modello, Color_Modello, status_E, Status, String.Empty, String.Empty, p_iAddress, Cor_Existe, l_TonerLevelTreatment, l_TonerNewQty)

            Catch theException As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + theException.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                Me.GravaLogError()

            End Try

            Me.Alertas = Me.GetDeviceAlerts(p_iAddress, p_Comunidade, p_Versao)
            ' The events reader receives bypass_Tray_1_Feed_Roller as its numeric argument in this
            ' variant.
            Me.Eventos = _deviceEvents.GetDeviceAlerts(p_iAddress, p_Comunidade, p_Versao, Modello, _deviceName, _deviceSerial, bypass_Tray_1_Feed_Roller)

        Catch excp As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + p_iAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + excp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            Me.GravaLogError()
        End Try

    End Sub

#End Region

End Class

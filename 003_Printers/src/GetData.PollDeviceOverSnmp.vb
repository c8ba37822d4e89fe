Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports SnmpSharpNet
Imports TorneRo.Resources.Library


Partial Public Class GetData

    Private Sub PollDeviceOverSnmp(ByVal IP As String, ByVal pComunnity As String, ByVal pVersao As String, ByVal pVerifyBW As Boolean)
        Try

            Dim mNome As String
            Dim mDateCreate As String
            Dim miD As String
            Dim miSerial As String
            Dim miType As String
            Dim miStatus As Integer
            Dim miColor As String
            Dim mLifeCount As Integer
            Dim mSupplyData As String
            Dim miDescription As String
            Dim mVersion As String
            Dim mModel As String
            Dim mMethodSNMP As String
            Dim mStatus As String
            Dim mHourCreate As String

            Dim mComm As New OctetString(pComunnity)
            Dim mParam As New AgentParameters(mComm)
            Dim mDeveloper As String = ResourceStrings.GetString(82439336)
            Dim mFirmware As String = ResourceStrings.GetString(82437233)

            mDateCreate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            mHourCreate = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            Select Case pVersao.ToUpper().Trim()
                Case Is = ResourceStrings.GetString(82414588)
                    mParam.Version = SnmpVersion.Ver1
                    Dim mPacket = New SnmpV1Packet()
                Case Is = ResourceStrings.GetString(82414568)
                    mParam.Version = SnmpVersion.Ver2
                    Dim mPacket = New SnmpV2Packet()

                Case Is = ResourceStrings.GetString(82414564)
                    mParam.Version = SnmpVersion.Ver3
                    Dim mPacket = New SnmpV3Packet()
            End Select

            Dim mAgentIP As New SnmpSharpNet.IpAddress(IP)
            Dim mTarget As New UdpTarget(mAgentIP, 161, 2000, 1)
            Dim mPdu As New Pdu(PduType.Get)
            Try
                mTarget.Request(mPdu, mParam)
            Finally
                mTarget.Close()
            End Try


            '===============================================================

            mVersion = String.Empty
            mStatus = QueryValueText(IP, pComunnity, pVersao, ResourceStrings.GetString(82442432))
            Select Case mStatus
                Case Is = ResourceStrings.GetString(82437027) : mVersion = ResourceStrings.GetString(82436987)
                Case Is = ResourceStrings.GetString(82437019) : mVersion = ResourceStrings.GetString(82436983)
                Case Is = ResourceStrings.GetString(82437011) : mVersion = ResourceStrings.GetString(82436965)
                Case Is = ResourceStrings.GetString(82437003) : mVersion = ResourceStrings.GetString(82436958)
                Case Is = ResourceStrings.GetString(82436995) : mVersion = ResourceStrings.GetString(82436943)
            End Select

            mModel = QueryValueText(IP, pComunnity, pVersao, ResourceStrings.GetString(82386066))
            mNome = QueryValueText(IP, pComunnity, pVersao, ResourceStrings.GetString(82390088))
            Dim mIPHostNm As String = QueryValueText(IP, pComunnity, pVersao, ResourceStrings.GetString(82392851))
            Dim mFornecedor As String = QueryValueText(IP, pComunnity, pVersao, ResourceStrings.GetString(82439233))
            Dim mLocalizacao As String = QueryValueText(IP, pComunnity, pVersao, ResourceStrings.GetString(82442456))
            Dim mContact As String = QueryValueText(IP, pComunnity, pVersao, ResourceStrings.GetString(82436187))
            Dim mExtraInfo As String = QueryValueText(IP, pComunnity, pVersao, ResourceStrings.GetString(82436163))

            mLifeCount = QueryValueInt(IP, pComunnity, pVersao, ResourceStrings.GetString(82439498))
            Dim Total_Impresso As Integer = QueryValueInt(IP, pComunnity, pVersao, ResourceStrings.GetString(82397360))
            Dim mCounterColor As Integer = QueryValueInt(IP, pComunnity, pVersao, ResourceStrings.GetString(82397317))
            Dim Mono As Integer = QueryValueInt(IP, pComunnity, pVersao, ResourceStrings.GetString(82397947))
            Dim mColorCount As Integer = QueryValueInt(IP, pComunnity, pVersao, ResourceStrings.GetString(82398781))

            mSupplyData = QueryValueText(IP, pComunnity, pVersao, ResourceStrings.GetString(82397575))

            mMethodSNMP = ResourceStrings.GetString(82391832)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mDateCreate & ResourceStrings.GetString(82438990) & mNome & ResourceStrings.GetString(82436922) & mLifeCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mDateCreate & ResourceStrings.GetString(82438990) & mNome & ResourceStrings.GetString(82437538) & Total_Impresso)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mDateCreate & ResourceStrings.GetString(82438990) & mNome & ResourceStrings.GetString(82437526) & mCounterColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mDateCreate & ResourceStrings.GetString(82438990) & mNome & ResourceStrings.GetString(82397900) & Mono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mDateCreate & ResourceStrings.GetString(82438990) & mNome & ResourceStrings.GetString(82437485) & mColorCount)

            Try
                miD = ResourceStrings.GetString(82391830)
                miSerial = CStr(_dh.Spl_Serial_Doc)
                miDescription = ResourceStrings.GetString(82392178)
                miType = _dh.Toner
                miStatus = CInt(Convert.ToInt32(mSupplyData.Substring(mSupplyData.IndexOf(ResourceStrings.GetString(82392312)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                miColor = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mDateCreate & ResourceStrings.GetString(82438990) & mNome & ResourceStrings.GetString(82438990) & mLifeCount & ResourceStrings.GetString(82438990) & miD & ResourceStrings.GetString(82438990) & miSerial & ResourceStrings.GetString(82438990) & miDescription & ResourceStrings.GetString(82438990) & miType & ResourceStrings.GetString(82438990) & miStatus & ResourceStrings.GetString(82438990) & miColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, mHourCreate, mModel, mMethodSNMP, mNome, miType, miColor, miD, mLifeCount, miSerial, miStatus)

                miType = _dh.Drum_Photoconductor
                miD = ResourceStrings.GetString(82395878)
                miSerial = CStr(_dh.Spl_Serial_Doc)
                miColor = _dh.Color_Black
                miDescription = ResourceStrings.GetString(82392178)
                miStatus = CInt(Convert.ToInt32(mSupplyData.Substring(mSupplyData.IndexOf(ResourceStrings.GetString(82392291)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mDateCreate & ResourceStrings.GetString(82438990) & mNome & ResourceStrings.GetString(82438990) & mLifeCount & ResourceStrings.GetString(82438990) & miD & ResourceStrings.GetString(82438990) & miSerial & ResourceStrings.GetString(82438990) & miDescription & ResourceStrings.GetString(82438990) & miType & ResourceStrings.GetString(82438990) & miStatus & ResourceStrings.GetString(82438990) & miColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, mHourCreate, mModel, mMethodSNMP, mNome, miType, miColor, miD, mLifeCount, miSerial, miStatus)

                miType = _dh.Laser
                miD = ResourceStrings.GetString(82392282)
                miSerial = CStr(_dh.Spl_Serial_Doc)
                miColor = _dh.Color_Na
                miDescription = ResourceStrings.GetString(82392178)
                miStatus = CInt(Convert.ToInt32(mSupplyData.Substring(mSupplyData.IndexOf(ResourceStrings.GetString(82392269)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mDateCreate & ResourceStrings.GetString(82438990) & mNome & ResourceStrings.GetString(82438990) & mLifeCount & ResourceStrings.GetString(82438990) & miD & ResourceStrings.GetString(82438990) & miSerial & ResourceStrings.GetString(82438990) & miDescription & ResourceStrings.GetString(82438990) & miType & ResourceStrings.GetString(82438990) & miStatus & ResourceStrings.GetString(82438990) & miColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, mHourCreate, mModel, mMethodSNMP, mNome, miType, miColor, miD, mLifeCount, miSerial, miStatus)

                miType = _dh.Fuser
                miD = ResourceStrings.GetString(82397805)
                miSerial = CStr(_dh.Spl_Serial_Doc)
                miColor = _dh.Color_Na
                miDescription = ResourceStrings.GetString(82392178)
                miStatus = CInt(Convert.ToInt32(mSupplyData.Substring(mSupplyData.IndexOf(ResourceStrings.GetString(82392247)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mDateCreate & ResourceStrings.GetString(82438990) & mNome & ResourceStrings.GetString(82438990) & mLifeCount & ResourceStrings.GetString(82438990) & miD & ResourceStrings.GetString(82438990) & miSerial & ResourceStrings.GetString(82438990) & miDescription & ResourceStrings.GetString(82438990) & miType & ResourceStrings.GetString(82438990) & miStatus & ResourceStrings.GetString(82438990) & miColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, mHourCreate, mModel, mMethodSNMP, mNome, miType, miColor, miD, mLifeCount, miSerial, miStatus)
            Catch ex As Exception
                _logger.TraceLog(mMethodSNMP, ex.Message)
            End Try

            'grava xml file 
            Try
                WriteXMLData(IP, pComunnity, pVersao, mMethodSNMP, mModel, mNome, mDateCreate)
                SaveInventoryReport(_deviceName, _deviceSerial, mDateCreate, mMethodSNMP, mModel, mNome, mIPHostNm, mLocalizacao, mVersion, mExtraInfo, mContact, IP, mFornecedor, mDeveloper, mFirmware)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try

            'try to get the alerts status
            Alertas = GetDeviceAlerts(IP, pComunnity, pVersao)
            Eventos = _deviceEvents.GetDeviceAlerts(IP, pComunnity, pVersao, mNome, _deviceName, _deviceSerial, mLifeCount)



        Catch ex As SnmpSharpNet.SnmpException
            ' SNMP exception
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82397518))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            Call GravaLogError()
        End Try

    End Sub

    Private Sub PollBrotherDevice(ByVal IP As String, ByVal pComunnity As String, ByVal pVersao As String, ByVal pVerifyBW As Boolean)
        Dim mPageCount As Integer
        Dim mPageCountOk As Boolean
        Try

            Dim mVersion As String
            Dim mNome As String
            Dim mStatus As String
            Dim mDateCreate As String
            Dim mMethodSNMP As String
            Dim mModel As String
            Dim mLifeCount As Integer

            Dim mComm As New OctetString(pComunnity)
            Dim mParam As New AgentParameters(mComm)
            Dim mDeveloper As String = ResourceStrings.GetString(82439336)
            Dim mFirmware As String = ResourceStrings.GetString(82437233)

            mDateCreate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            Select Case pVersao.ToUpper().Trim()
                Case Is = ResourceStrings.GetString(82414588)
                    mParam.Version = SnmpVersion.Ver1
                    Dim mPacket = New SnmpV1Packet()
                Case Is = ResourceStrings.GetString(82414568)
                    mParam.Version = SnmpVersion.Ver2
                    Dim mPacket = New SnmpV2Packet()

                Case Is = ResourceStrings.GetString(82414564)
                    mParam.Version = SnmpVersion.Ver3
                    Dim mPacket = New SnmpV3Packet()
            End Select

            Dim mAgentIP As New SnmpSharpNet.IpAddress(IP)
            Dim mTarget As New UdpTarget(mAgentIP, 161, 2000, 1)
            Dim mPdu As New Pdu(PduType.Get)
            Try
                mTarget.Request(mPdu, mParam)
            Finally
                mTarget.Close()
            End Try

            mVersion = String.Empty
            mStatus = QueryValueText(IP, pComunnity, pVersao, ResourceStrings.GetString(82442432))
            Select Case mStatus
                Case Is = ResourceStrings.GetString(82437027) : mVersion = ResourceStrings.GetString(82436987)
                Case Is = ResourceStrings.GetString(82437019) : mVersion = ResourceStrings.GetString(82436983)
                Case Is = ResourceStrings.GetString(82437011) : mVersion = ResourceStrings.GetString(82436965)
                Case Is = ResourceStrings.GetString(82437003) : mVersion = ResourceStrings.GetString(82436958)
                Case Is = ResourceStrings.GetString(82436995) : mVersion = ResourceStrings.GetString(82436943)
            End Select

            mModel = QueryValueText(IP, pComunnity, pVersao, ResourceStrings.GetString(82386066))
            mNome = QueryValueText(IP, pComunnity, pVersao, ResourceStrings.GetString(82390088))
            Dim mIPHostNm As String = QueryValueText(IP, pComunnity, pVersao, ResourceStrings.GetString(82392851))
            Dim mFornecedor As String = QueryValueText(IP, pComunnity, pVersao, ResourceStrings.GetString(82439233))
            Dim mLocalizacao As String = QueryValueText(IP, pComunnity, pVersao, ResourceStrings.GetString(82442456))
            Dim mContact As String = QueryValueText(IP, pComunnity, pVersao, ResourceStrings.GetString(82436187))
            Dim mExtraInfo As String = QueryValueText(IP, pComunnity, pVersao, ResourceStrings.GetString(82436163))

            mLifeCount = QueryValueInt(IP, pComunnity, pVersao, ResourceStrings.GetString(82439498))

            Dim mResponse As String
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82396215)) Then
                Try
                    Dim mClient As New WebClient()
                    mResponse = Web_Brother_3(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82396196))
                    mPageCount = Convert.ToInt32(mResponse)
                    mPageCountOk = True
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82391832), ResourceStrings.GetString(82396670) & ex.Message)
                End Try
            End If

            mMethodSNMP = ResourceStrings.GetString(82391832)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mDateCreate & ResourceStrings.GetString(82438990) & mNome & ResourceStrings.GetString(82436922) & mLifeCount)
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82396215)) AndAlso mPageCountOk Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mDateCreate & ResourceStrings.GetString(82438990) & mNome & ResourceStrings.GetString(82396651) & mPageCount)
            End If
            _logger.TraceLog(mMethodSNMP, CStr(mPageCount))

            'grava xml file 
            Try
                WriteXMLData(IP, pComunnity, pVersao, mMethodSNMP, mModel, mNome, mDateCreate)
                SaveInventoryReport(_deviceName, _deviceSerial, mDateCreate, mMethodSNMP, mModel, mNome, mIPHostNm, mLocalizacao, mVersion, mExtraInfo, mContact, IP, mFornecedor, mDeveloper, mFirmware)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try

            'try to get the alerts status
            Alertas = GetDeviceAlerts(IP, pComunnity, pVersao)
            Eventos = _deviceEvents.GetDeviceAlerts(IP, pComunnity, pVersao, mNome, _deviceName, _deviceSerial, mLifeCount)

        Catch ex As SnmpSharpNet.SnmpException
            ' SNMP exception
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82397518))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            Call GravaLogError()
        End Try

    End Sub

    Private Sub ReadPrinterCounters(ByVal IP As String, ByVal pComunnity As String, ByVal pVersao As String, ByVal pVerifyBW As Boolean)
        Try
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim mPacket As Object
            Dim mPdu As Pdu
            Dim mNome As String
            Dim mVersion As String
            Dim mDateCreate As String
            Dim mStatus As String
            Dim mParam As AgentParameters
            Dim mLifeCount As Integer
            Dim mColorCount As Integer
            Dim mModel As String
            Dim mMonoCount As Integer
            Dim mMethodSNMP As String

            Dim mComm As New OctetString(pComunnity)
            mParam = New AgentParameters(mComm)
            Dim mDeveloper As String = ResourceStrings.GetString(82443000)
            Dim mFirmware As String = ResourceStrings.GetString(82437233)

            mDateCreate = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            Select Case pVersao.ToUpper().Trim()
                Case Is = ResourceStrings.GetString(82414588)
                    mParam.Version = SnmpVersion.Ver1
                    mPacket = New SnmpV1Packet()
                Case Is = ResourceStrings.GetString(82414568)
                    mParam.Version = SnmpVersion.Ver2
                    mPacket = New SnmpV2Packet()

                Case Is = ResourceStrings.GetString(82414564)
                    mParam.Version = SnmpVersion.Ver3
                    mPacket = New SnmpV3Packet()
            End Select

            Dim mAgentIP As New SnmpSharpNet.IpAddress(IP)
            Dim mTarget As New UdpTarget(mAgentIP, 161, 2000, 1)
            mPdu = New Pdu(PduType.Get)
            mPdu.VbList.Add(ResourceStrings.GetString(82412720))
            mPdu.VbList.Add(ResourceStrings.GetString(82392063))
            mPdu.VbList.Add(ResourceStrings.GetString(82396021))
            mPdu.VbList.Add(ResourceStrings.GetString(82391976))
            mPdu.VbList.Add(ResourceStrings.GetString(82439209))
            mPdu.VbList.Add(ResourceStrings.GetString(82397990))
            mPdu.VbList.Add(ResourceStrings.GetString(82398015))
            mPdu.VbList.Add(ResourceStrings.GetString(82436139))
            mPdu.VbList.Add(ResourceStrings.GetString(82439184))
            Try
                mPacket = mTarget.Request(mPdu, mParam)
            Finally
                mTarget.Close()
            End Try

            mVersion = String.Empty
            mStatus = CallByName(CallByName(CallByName(mPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Select Case mStatus
                Case Is = ResourceStrings.GetString(82437027) : mVersion = ResourceStrings.GetString(82436987)
                Case Is = ResourceStrings.GetString(82437019) : mVersion = ResourceStrings.GetString(82436983)
                Case Is = ResourceStrings.GetString(82437011) : mVersion = ResourceStrings.GetString(82436965)
                Case Is = ResourceStrings.GetString(82437003) : mVersion = ResourceStrings.GetString(82436958)
                Case Is = ResourceStrings.GetString(82436995) : mVersion = ResourceStrings.GetString(82436943)
            End Select

            mLifeCount = CInt(CallByName(CallByName(CallByName(mPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            mColorCount = QueryValueInt(IP, pComunnity, pVersao, ResourceStrings.GetString(82397317)) + QueryValueInt(IP, pComunnity, pVersao, ResourceStrings.GetString(82396625))
            mMonoCount = mLifeCount - mColorCount
            mMethodSNMP = ResourceStrings.GetString(82391832)
            mModel = CallByName(CallByName(CallByName(mPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            mNome = CallByName(CallByName(CallByName(mPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim mIPHostNm As String = String.Empty
            Dim mFornecedor As String = CallByName(CallByName(CallByName(mPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim mLocalizacao As String = CallByName(CallByName(CallByName(mPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim mExtraInfo As String = CallByName(CallByName(CallByName(mPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim mContact As String = CallByName(CallByName(CallByName(mPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mDateCreate & ResourceStrings.GetString(82438990) & mNome & ResourceStrings.GetString(82436922) & mLifeCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mDateCreate & ResourceStrings.GetString(82438990) & mNome & ResourceStrings.GetString(82443894) & mMonoCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mDateCreate & ResourceStrings.GetString(82438990) & mNome & ResourceStrings.GetString(82443870) & mColorCount)

            QueryTonerLevels(IP, pComunnity, pVersao, mModel, mNome, mMonoCount, mColorCount)

            'try to get the alerts status
            Alertas = GetDeviceAlerts(IP, pComunnity, pVersao)
            Eventos = _deviceEvents.GetDeviceAlerts(IP, pComunnity, pVersao, mNome, _deviceName, _deviceSerial, mLifeCount)

            'grava xml file 
            Try
                WriteXMLData(IP, pComunnity, pVersao, mMethodSNMP, mModel, mNome, mDateCreate)
                SaveInventoryReport(_deviceName, _deviceSerial, mDateCreate, mMethodSNMP, mModel, mNome, mIPHostNm, mLocalizacao, mVersion, mExtraInfo, mContact, IP, mFornecedor, mDeveloper, mFirmware)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' SNMP exception
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            Call GravaLogError()
        End Try

    End Sub

End Class

''' <summary>
''' Reads a printer port's host name or IP address and SNMP community from the Standard TCP/IP Port
''' registry entries, queries the device through the shared GetData instance, and stores the
''' returned model and serial under the print queue's registry key. The two port lookups supply the
''' address and community that GetDeviceInfo expects, and GetDeviceInfo calls SetSerialOnReg only
''' when both device values differ from "PJA".
''' </summary>
Public Class SnmpCom
    Private log As Debug
    Private snmpLib As Printers.GetData

    Public Sub New()
        log = New Debug
        snmpLib = New Printers.GetData
    End Sub

    'Pegar Ip/Hostname da porta TCP/IP
    Public Function GetIpFromPort(ByVal PortName As String) As String
        Dim strIp As String = ""
        Try
            ' A missing key or value yields Nothing, which the String constructor turns into an
            ' empty string, so the IPAddress fallback runs. Any exception leaves the empty string
            ' as the result.
            strIp = New String(CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Monitors\Standard TCP/IP Port\Ports\" & PortName, "HostName", Nothing), Char()))
            If strIp.Trim.Equals("") Then
                strIp = New String(CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Monitors\Standard TCP/IP Port\Ports\" & PortName, "IPAddress", Nothing), Char()))
            End If
        Catch ex As Exception
            log.TraceLog("PjaOperationError", "Erro ao tentar recuperar endereço ip da porta TCP/IP '" & PortName & "'")
            log.TraceLog("PjaOperationError", ex.Message)
        End Try
        Return strIp
    End Function

    'Pegar SNMPCommunity da porta TCP/IP
    Public Function GetCommunitFromPort(ByVal PortName As String) As String
        Dim strCom As String = ""
        Try
            strCom = New String(CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Monitors\Standard TCP/IP Port\Ports\" & PortName, "SNMP Community", Nothing), Char()))
            ' A blank community, or a failed read, falls back to "public".
            If strCom.Trim.Equals("") Then
                strCom = "public"
            End If
        Catch ex As Exception
            strCom = "public"
            log.TraceLog("PjaOperationError", "Erro ao tentar recuperar SNMP Community da porta TCP/IP '" & PortName & "'")
            log.TraceLog("PjaOperationError", ex.Message)
        End Try
        Return strCom
    End Function

    Public Function GetDeviceInfo(ByVal ComSNMP As String, ByVal Endereco As String, ByVal Fila As String) As String
        log.TraceLog("SetPrinterDataRegister", "Executando Função GetDeviceInfo")
        snmpLib.StartRead(Endereco, ComSNMP, "VER.2", False, "2D3L3T3", "2D3L3T3")
        ' And evaluates both sides, and both must differ from "PJA" before anything is written to
        ' the registry.
        If snmpLib.PJA_Modelo <> "PJA" And snmpLib.PJA_Serial <> "PJA" Then
            log.TraceLog("SetPrinterDataRegister", "Modelo: " & snmpLib.PJA_Modelo)
            log.TraceLog("SetPrinterDataRegister", "Serial: " & snmpLib.PJA_Serial)
            SetSerialOnReg(Fila, snmpLib.PJA_Modelo, snmpLib.PJA_Serial)
        Else
            log.TraceLog("SetPrinterDataRegister", "Não foi possivel capturar dados do equipamento fisico da fila " & Fila)
        End If
        ' The model and serial are joined with "@" whatever the read outcome, so callers must
        ' split on "@".
        Return snmpLib.PJA_Modelo & "@" & snmpLib.PJA_Serial
    End Function

    'Adiciona Serial e modelo no registro da fila
    Public Sub SetSerialOnReg(ByVal Fila As String, ByVal Modelo As String, ByVal Serial As String)
        If Not Serial.Trim = "" Then
            Try
                Dim regStr As Microsoft.Win32.RegistryKey
                ' If the queue key does not exist, OpenSubKey returns Nothing and the next
                ' SetValue throws, which the Catch logs.
                regStr = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\Printers\" & Fila, True)

                regStr.SetValue("TorneRoModel", Modelo)
                regStr.SetValue("TorneRoSerial", Serial)
                ' The timestamp is stored as day-first text with a 24-hour clock.
                regStr.SetValue("TorneRoLastUpdate", Format(Date.Now, "dd/MM/yyyy HH:mm:ss"))
                regStr.Close()
            Catch ex As Exception
                log.TraceLog(My.Application.Info.AssemblyName, "Falha ao inserir dados de hardware no registro do Windows'")
                log.TraceLog(My.Application.Info.AssemblyName, ex.Message)
            End Try
        End If
    End Sub

End Class

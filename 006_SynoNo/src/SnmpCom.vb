' Finds a printer port's host address and SNMP community in the Standard TCP/IP Port registry
' settings, reads the device over SNMP through GetData, and saves the reported model and serial on
' the printer queue's registry key. GetDeviceInfo calls SetSerialOnReg itself. Failures are logged
' through Debug, not thrown.
Imports Microsoft.Win32

Public Class SnmpCom
    Private log As New Debug
    Private snmpLib As New TorneRo.Printers.GetData

    Public Function GetIpFromPort(PortName As String) As String
        Dim ip As String = ""
        Dim key As String = "HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Monitors\Standard TCP/IP Port\Ports\" + PortName
        Try
            ' HostName is tried first and IPAddress only when it is blank; on any exception the
            ' error is logged and ip, still "", is returned.
            ip = New String(CType(My.Computer.Registry.GetValue(key, "HostName", Nothing), Char()))
            If ip.Trim.Equals("") = True Then ip = New String(CType(My.Computer.Registry.GetValue(key, "IPAddress", Nothing), Char()))
        Catch ex As Exception
            log.TraceLog("PjaOperationError", "Erro ao tentar recuperar endereço ip da porta TCP/IP '" + PortName + "'")
            log.TraceLog("PjaOperationError", ex.Message)
        End Try
        Return ip
    End Function

    Public Function GetCommunitFromPort(PortName As String) As String
        Dim snmpCommunity As String = ""
        Dim key As String = "HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Monitors\Standard TCP/IP Port\Ports\" + PortName
        Try
            snmpCommunity = New String(CType(My.Computer.Registry.GetValue(key, "SNMP Community", Nothing), Char()))
            ' A blank value and a failed read both give "public", so callers always receive a
            ' non-empty community.
            If snmpCommunity.Trim.Equals("") = True Then snmpCommunity = "public"
        Catch ex As Exception
            snmpCommunity = "public"
            log.TraceLog("PjaOperationError", "Erro ao tentar recuperar SNMP Community da porta TCP/IP '" + PortName + "'")
            log.TraceLog("PjaOperationError", ex.Message)
        End Try
        Return snmpCommunity
    End Function

    Public Function GetDeviceInfo(ComSNMP As String, Endereco As String, Fila As String) As String
        snmpLib.StartRead(Endereco, ComSNMP, "VER.2", False, "2D3L3T3", "2D3L3T3")
        ' The registry is written only when neither value equals "PJA", but the result is built
        ' either way: model "M1" and serial "S9" return "M1@S9".
        If snmpLib.PJA_Modelo <> "PJA" And snmpLib.PJA_Serial <> "PJA" Then SetSerialOnReg(Fila, snmpLib.PJA_Modelo, snmpLib.PJA_Serial)
        Return snmpLib.PJA_Modelo + "@" + snmpLib.PJA_Serial
    End Function

    Public Sub SetSerialOnReg(Fila As String, Modelo As String, Serial As String)
        If Serial.Trim = "" Then Exit Sub
        Dim reg_Printer As RegistryKey = Nothing
        Try
            ' A missing queue key makes OpenSubKey return Nothing, so SetValue throws and the
            ' Catch logs it.
            reg_Printer = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\Printers\" + Fila, True)
            reg_Printer.SetValue("TorneRoModel", Modelo)
            reg_Printer.SetValue("TorneRoSerial", Serial)
        Catch ex As Exception
            log.TraceLog(My.Application.Info.AssemblyName, "Falha ao inserir dados de hardware no registro do Windows'")
            log.TraceLog(My.Application.Info.AssemblyName, ex.Message)
        Finally
            If reg_Printer IsNot Nothing Then reg_Printer.Close()
        End Try
    End Sub

End Class

Imports System.IO
Imports System.Xml

''' <summary>
''' Installation data for the billing records: the reseller and customer codes of CONFIG.xml, the
''' model and serial that SnmpCom keeps on each queue's registry key, the server's domain and address,
''' and one record per queue under PJA\Queue. CONFIG.xml is read on each call, so a missing or broken
''' file reaches the caller, which logs it and skips that pass.
''' </summary>
Public Class CodigosAuxiliares

    Private servidor As New Printers.GetData

    Private Function Config(ByVal Campo As String) As String
        Dim XML As New XmlDocument
        XML.Load(My.Application.Info.DirectoryPath & "\CONFIG.xml")
        Return XML.SelectSingleNode("INFO").SelectSingleNode(Campo).InnerText
    End Function

    Public Function GetPartner() As String
        Return Config("REVENDA")
    End Function

    ''' <summary>
    ''' The installation has one customer, so every queue gets the same code.
    ''' </summary>
    Public Function GetCustomer(ByVal Fila As String) As String
        Return Config("CLIENTE")
    End Function

    Public Function GetServerDomain() As String
        Return servidor.GetServerDomain()
    End Function

    Public Function GetServerIP() As String
        Return servidor.GetServerIP()
    End Function

    ''' <summary>
    ''' TorneRoModel as SnmpCom.SetSerialOnReg wrote it on the queue's key; "" when the key or value
    ''' is missing.
    ''' </summary>
    Public Function GetModelFromReg(ByVal Fila As String) As String
        Return If(CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\Printers\" & Fila, "TorneRoModel", "")), "")
    End Function

    Public Function GetSerialFromReg(ByVal Fila As String) As String
        Return If(CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\Printers\" & Fila, "TorneRoSerial", "")), "")
    End Function

    ''' <summary>
    ''' Writes PJA\Queue\&lt;Fila&gt;.xml. Without device data (ComDados False) the model, serial,
    ''' address and time that a job recorded stay, and only the flag and data type change.
    ''' </summary>
    Public Sub Create_Data_Queue(ByVal Fila As String, ByVal Modelo As String, ByVal Serial As String, ByVal Endereco As String, ByVal Monitorada As String, ByVal ComDados As Boolean, ByVal DataHora As String, ByVal DataType As String)
        Dim Arquivo As String = My.Application.Info.DirectoryPath & "\PJA\Queue\" & Fila & ".xml"
        If Directory.Exists(My.Application.Info.DirectoryPath & "\PJA\Queue").Equals(False) Then
            Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\PJA\Queue")
        End If
        If ComDados.Equals(False) And File.Exists(Arquivo) Then
            Dim Anterior As New XmlDocument
            Anterior.Load(Arquivo)
            Modelo = Anterior.SelectSingleNode("INFO").SelectSingleNode("MODELO").InnerText
            Serial = Anterior.SelectSingleNode("INFO").SelectSingleNode("SERIAL").InnerText
            Endereco = Anterior.SelectSingleNode("INFO").SelectSingleNode("ENDERECO").InnerText
            DataHora = Anterior.SelectSingleNode("INFO").SelectSingleNode("DATAHORA").InnerText
        End If
        Dim writer As New XmlTextWriter(Arquivo, Nothing)
        writer.WriteStartDocument()
        writer.Formatting = Formatting.Indented
        writer.WriteStartElement("INFO")
        writer.WriteElementString("FILA", Fila)
        writer.WriteElementString("MODELO", Modelo)
        writer.WriteElementString("SERIAL", Serial)
        writer.WriteElementString("ENDERECO", Endereco)
        writer.WriteElementString("MONITORADA", Monitorada)
        writer.WriteElementString("DATAHORA", DataHora)
        writer.WriteElementString("DATATYPE", DataType)
        writer.WriteEndElement()
        writer.Close()
    End Sub

End Class

' Holds the state of the partial GetData class: untyped ArrayLists, string fields, a DataTable and
' helper objects, all created with each GetData instance.
#Region " Imports "

Imports System
Imports System.Collections
Imports System.Management
Imports System.Data.SqlClient
Imports System.Net.Sockets
Imports System.Data

#End Region

Partial Public Class GetData

#Region " Variables "

    ''' <summary>
    ''' Every ArrayList here is built by its initializer, so each starts empty rather than Nothing,
    ''' and it holds untyped Object entries.
    ''' </summary>
    Dim _errorLog As New ArrayList

    Public ModelosValidados As New ArrayList

    Dim _reportLines As New ArrayList
    Dim _detailLines As New ArrayList

#Region " Arquivos para Receber dados de Arquivo de Texto Tabulado "

    Public CounterList As New ArrayList
    Public SupplyList As New ArrayList

#End Region

    Dim _deviceName As String
    Dim _deviceSerial As String

#Region " Atributos do UDC "

    ''' <summary>
    ''' These strings have no initializers, so each is Nothing until code assigns it.
    ''' </summary>
    Public ArquivoInventario As String
    Public PJA_Modelo As String
    Public PJA_Serial As String
    ''' <summary>
    ''' Eventos starts as a new DataTable with no columns or rows.
    ''' </summary>
    Public Eventos As New DataTable
    Public ArquivoSuppies As String
    Public ArquivoEvents As String
    Public DeviceHomolog As String
    Public Alertas As String

#End Region

    Dim _homologDescription As String

#Region " Events "

    Public Events_DT As New ArrayList

#End Region

    Dim _dh As New SystemVars
    Dim _logger As New Debug
    Dim _deviceEvents As New Events
    Dim _cipher As New Secret.Cripto

#Region " Tipos (Classes/Estruturas de Dados) "

#End Region

#Region " Enumeradores (Types) "


#End Region

#Region " Funcoes e Sub-rotinas Criticas "

    Public UsbPrinters As New ArrayList
    Public UsbSpoolCounter As New ArrayList
    Public UsbSpoolCounterVendor As New ArrayList
    ''' <summary>
    ''' UsbSpoolQueue is the only numeric field here and starts at zero.
    ''' </summary>
    Public UsbSpoolQueue As Integer = 0

#End Region

#End Region

End Class

''' <summary>
''' Holds one device's model and serial number with printed page counts by color and scanned page
''' counts by source.
''' </summary>
Public Class PrinterUsbReport
    Property ModelName As String
    Property SerialNumber As String
    Property TotalPages As Integer
    Property ColorPages As Integer
    Property MonochromePages As Integer
    Property ScannedTotal As Integer
    Property ScannedADFSX As Integer
    Property ScannedADFDX As Integer
    Property ScannedFlatbed As Integer
End Class

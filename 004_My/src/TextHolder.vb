''' <summary>
''' The four values HandleLoad reads from scheduledTools.xml; each stays Nothing until assigned.
''' </summary>
Public Class TextHolder
    Public Property OutputFolder() As String
    Public Property RegKey() As String
    Public Property PrinterName() As String
    Public Property FileSuffix() As String
End Class

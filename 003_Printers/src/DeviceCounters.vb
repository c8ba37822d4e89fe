''' <summary>
''' Holds three settable integer counters for a device, with no checks relating them.
''' </summary>
Public Class DeviceCounters

#Region "Members"

    '总数
    Public Property Life As Integer

    '总彩色
    Public Property TotalColor As Integer

    '总黑白
    Public Property TotalMono As Integer

#End Region

End Class

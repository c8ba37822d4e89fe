''' <summary>
''' Pairs two free-form strings, a counter's name and its kind, without validation.
''' </summary>
Public Class DeviceCountersType

#Region "Members"

    '计数器名称（黑，青，品等）
    Public Property Name As String

    '计数器类型（Scan，FaxReceive等）
    Public Property Type As String

#End Region

End Class

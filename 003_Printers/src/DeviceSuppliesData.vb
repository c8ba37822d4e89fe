''' <summary>
''' Describes one supply item with three strings and an integer level whose range is never checked.
''' </summary>
Public Class DeviceSuppliesData

#Region "Members"

    '描述
    Public Property Description As String

    '耗材类型
    Public Property Type As String

    '颜色
    Public Property Color As String

    '余量
    Public Property Level As Integer

#End Region

End Class

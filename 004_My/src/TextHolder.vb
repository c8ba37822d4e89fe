''' <summary>
''' Plain container for four unrelated strings; each stays Nothing until assigned.
''' </summary>
Public Class TextHolder
    Public Property FirstText() As String
    Public Property SecondText() As String
    Public Property ThirdText() As String
    Public Property FourthText() As String
End Class

' Adds a private helper that returns an empty string for any input.
Partial Public Class GetData
    Private Function GetEmptyText(ByVal value As String, ByVal format As String) As String
        Return String.Empty
    End Function
End Class

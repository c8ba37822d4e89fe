' Stand-in for the program's hidden-string table (StringDecoder.GetString(id)). The real table is
' not in the project and is not decoded: each id gives "_" followed by its digits, e.g.
' 1055821082 -> "_1055821082".
Public Module StringDecoder

    Public Function GetString(ByVal id As Integer) As String
        Return "_" & id.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

End Module

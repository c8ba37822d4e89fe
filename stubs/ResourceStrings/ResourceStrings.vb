' Stand-in for the hidden-string table that 003_Printers reads as ResourceStrings.GetString(id)
' (also through Global.ResourceStrings and the aliases x and Res). The real table is not in the
' project and is not decoded: each id gives "_" followed by its digits, e.g. 82408122 -> "_82408122".
Public Module ResourceStrings

    Public Function GetString(ByVal id As Integer) As String
        Return "_" & id.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

End Module

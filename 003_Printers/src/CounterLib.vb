''' <summary>
''' Holds the counter names as public string fields, each an instance value whose text matches its
''' field name after the cnt_ prefix except cnt_Life, which holds "PrinterPageCount"; the names
''' cover totals, copy, A3, A4 and fax with color and mono splits, plus scan and duplex.
''' </summary>
Public Class CounterLib               'Counter
    'MFP Countert
    Public cnt_Life As String = "PrinterPageCount"
    Public cnt_Total_Color As String = "Total_Color"
    Public cnt_Total_Mono As String = "Total_Mono"
    Public cnt_Copy As String = "Copy"
    Public cnt_Copy_Color As String = "Copy_Color"
    Public cnt_Copy_Mono As String = "Copy_Mono"
    Public cnt_A3 As String = "A3"
    Public cnt_A3_Color As String = "A3_Color"
    Public cnt_A3_Mono As String = "A3_Mono"
    Public cnt_A4 As String = "A4"
    Public cnt_A4_Color As String = "A4_Color"
    Public cnt_A4_Mono As String = "A4_Mono"
    Public cnt_Scan As String = "Scan"
    Public cnt_Fax As String = "Fax"
    Public cnt_Fax_Color As String = "Fax_Color"
    Public cnt_Fax_Mono As String = "Fax_Mono"
    Public cnt_Duplex As String = "Duplex"
End Class

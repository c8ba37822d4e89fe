''' <summary>
''' My.Resources of 003_Printers: the names GetData.SerialNumber.vb reads, from the manifest
''' Printers.Resources (My Project/Resources.resx).
''' </summary>
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Friend ReadOnly Property _1_API_KYOCERA() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_1_API_KYOCERA", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_1() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_1", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_2() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_2", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_3() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_3", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_4() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_4", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_5() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_5", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_6() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_6", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_7() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_7", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_8() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_8", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_9() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_9", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_10() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_10", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_11() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_11", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_12() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_12", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_13() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_13", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_14() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_14", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_15() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_15", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_16() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_16", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_17() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_17", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_18() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_18", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_19() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_19", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_20() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_20", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_21() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_21", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_22() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_22", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_23() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_23", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_24() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_24", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_25() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_25", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_26() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_26", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

        Friend ReadOnly Property _7_27() As String
            Get
                Return Global.Printers.Resources.GetResourceManager().GetString("_7_27", Global.Printers.Resources.GetResourceCulture())
            End Get
        End Property

    End Module

End Namespace

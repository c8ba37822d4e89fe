Option Strict On
Option Explicit On

Imports System

'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
Friend Module Resources
    
    Private resourceMan As Global.System.Resources.ResourceManager
    
    Private resourceCulture As Global.System.Globalization.CultureInfo
    
    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Function GetResourceManager() As Global.System.Resources.ResourceManager
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Printers.Resources", GetType(Resources).Assembly)
            resourceMan = temp
        End If
        Return resourceMan
    End Function
    
    '''<summary>
    '''  Returns the culture used for resource lookups using this strongly typed resource class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Function GetResourceCulture() As Global.System.Globalization.CultureInfo
        Return resourceCulture
    End Function
    
    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Sub SetResourceCulture(ByVal value As Global.System.Globalization.CultureInfo)
        resourceCulture = value
    End Sub
    Friend ReadOnly Property Printers_txt1() As String
        Get
            Return GetResourceManager().GetString("Printers_txt1", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt2() As String
        Get
            Return GetResourceManager().GetString("Printers_txt2", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt3() As String
        Get
            Return GetResourceManager().GetString("Printers_txt3", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt4() As String
        Get
            Return GetResourceManager().GetString("Printers_txt4", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt6() As String
        Get
            Return GetResourceManager().GetString("Printers_txt6", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt7() As String
        Get
            Return GetResourceManager().GetString("Printers_txt7", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt8() As String
        Get
            Return GetResourceManager().GetString("Printers_txt8", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt9() As String
        Get
            Return GetResourceManager().GetString("Printers_txt9", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt12() As String
        Get
            Return GetResourceManager().GetString("Printers_txt12", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt15() As String
        Get
            Return GetResourceManager().GetString("Printers_txt15", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt16() As String
        Get
            Return GetResourceManager().GetString("Printers_txt16", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt17() As String
        Get
            Return GetResourceManager().GetString("Printers_txt17", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt19() As String
        Get
            Return GetResourceManager().GetString("Printers_txt19", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt20() As String
        Get
            Return GetResourceManager().GetString("Printers_txt20", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt21() As String
        Get
            Return GetResourceManager().GetString("Printers_txt21", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt22() As String
        Get
            Return GetResourceManager().GetString("Printers_txt22", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt23() As String
        Get
            Return GetResourceManager().GetString("Printers_txt23", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt24() As String
        Get
            Return GetResourceManager().GetString("Printers_txt24", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt25() As String
        Get
            Return GetResourceManager().GetString("Printers_txt25", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt26() As String
        Get
            Return GetResourceManager().GetString("Printers_txt26", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt27() As String
        Get
            Return GetResourceManager().GetString("Printers_txt27", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt28() As String
        Get
            Return GetResourceManager().GetString("Printers_txt28", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt29() As String
        Get
            Return GetResourceManager().GetString("Printers_txt29", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt30() As String
        Get
            Return GetResourceManager().GetString("Printers_txt30", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt31() As String
        Get
            Return GetResourceManager().GetString("Printers_txt31", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt32() As String
        Get
            Return GetResourceManager().GetString("Printers_txt32", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt33() As String
        Get
            Return GetResourceManager().GetString("Printers_txt33", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt34() As String
        Get
            Return GetResourceManager().GetString("Printers_txt34", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt35() As String
        Get
            Return GetResourceManager().GetString("Printers_txt35", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt37() As String
        Get
            Return GetResourceManager().GetString("Printers_txt37", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt39() As String
        Get
            Return GetResourceManager().GetString("Printers_txt39", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt40() As String
        Get
            Return GetResourceManager().GetString("Printers_txt40", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt41() As String
        Get
            Return GetResourceManager().GetString("Printers_txt41", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt42() As String
        Get
            Return GetResourceManager().GetString("Printers_txt42", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt44() As String
        Get
            Return GetResourceManager().GetString("Printers_txt44", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt45() As String
        Get
            Return GetResourceManager().GetString("Printers_txt45", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt46() As String
        Get
            Return GetResourceManager().GetString("Printers_txt46", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt50() As String
        Get
            Return GetResourceManager().GetString("Printers_txt50", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt53() As String
        Get
            Return GetResourceManager().GetString("Printers_txt53", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt57() As String
        Get
            Return GetResourceManager().GetString("Printers_txt57", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt58() As String
        Get
            Return GetResourceManager().GetString("Printers_txt58", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt59() As String
        Get
            Return GetResourceManager().GetString("Printers_txt59", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt61() As String
        Get
            Return GetResourceManager().GetString("Printers_txt61", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt64() As String
        Get
            Return GetResourceManager().GetString("Printers_txt64", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt65() As String
        Get
            Return GetResourceManager().GetString("Printers_txt65", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt66() As String
        Get
            Return GetResourceManager().GetString("Printers_txt66", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt68() As String
        Get
            Return GetResourceManager().GetString("Printers_txt68", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt69() As String
        Get
            Return GetResourceManager().GetString("Printers_txt69", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt70() As String
        Get
            Return GetResourceManager().GetString("Printers_txt70", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt71() As String
        Get
            Return GetResourceManager().GetString("Printers_txt71", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt72() As String
        Get
            Return GetResourceManager().GetString("Printers_txt72", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt73() As String
        Get
            Return GetResourceManager().GetString("Printers_txt73", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt74() As String
        Get
            Return GetResourceManager().GetString("Printers_txt74", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Printers_txt76() As String
        Get
            Return GetResourceManager().GetString("Printers_txt76", resourceCulture)
        End Get
    End Property

    Friend Class Texts

        Friend Shared ReadOnly Property TRACE_LOG_STARTING_COLLECTION() As String
            Get
                Return GetResourceManager().GetString("Texts_TRACE_LOG_STARTING_COLLECTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TRACE_LOG_FUNCTION_GET_DATA_BY_SNMP() As String
            Get
                Return GetResourceManager().GetString("Texts_TRACE_LOG_FUNCTION_GET_DATA_BY_SNMP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DATE_INTERNATIONAL() As String
            Get
                Return GetResourceManager().GetString("Texts_DATE_INTERNATIONAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DATE_DEFAULT() As String
            Get
                Return GetResourceManager().GetString("Texts_DATE_DEFAULT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OID_SERVICE_ID() As String
            Get
                Return GetResourceManager().GetString("Texts_OID_SERVICE_ID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OID_MACHINE_TYPE() As String
            Get
                Return GetResourceManager().GetString("Texts_OID_MACHINE_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OID_SCANNER_TYPE() As String
            Get
                Return GetResourceManager().GetString("Texts_OID_SCANNER_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OID_SERIAL() As String
            Get
                Return GetResourceManager().GetString("Texts_OID_SERIAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OID_SCANNER_SERIAL() As String
            Get
                Return GetResourceManager().GetString("Texts_OID_SCANNER_SERIAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OID_PRINTER_COUNTERS() As String
            Get
                Return GetResourceManager().GetString("Texts_OID_PRINTER_COUNTERS", resourceCulture)
            End Get
        End Property

    End Class
End Module

''' <summary>
''' Holds the settings for reaching a device over SNMP, together with a set of text labels for
''' printer supplies and parts. SnmpConfig only stores values; nothing in it connects, checks or
''' converts them. SystemVars fills its label fields in its constructor by looking up strings from
''' ResourceStrings by numeric key, so a new instance is ready to use at once. Its list of Canon
''' models is the exception: it stays empty until CanonWeb is called, so callers must call that
''' method before reading the list.
''' </summary>
Public Class SnmpConfig
    Public Property DEVICE_ADDRESS As String
    Public Property PERFIL As String
    ''' <summary>
    ''' The version is the only numeric setting; timeout, retry and port below are kept as strings
    ''' and must be converted by whoever uses them.
    ''' </summary>
    Public Property SNMP_VERSION As Integer
    ''' <summary>
    ''' In SNMP the community string is the credential for versions 1 and 2c, while the security
    ''' level, user name and auth/priv fields that follow carry the version 3 credentials.
    ''' </summary>
    Public Property SNMP_COMMUNITY As String
    Public Property SNMP_SEC_LEVEL As String
    Public Property SNMP_USERNAME As String
    Public Property SNMP_AUTHPROTOCOL As String
    Public Property SNMP_AUTHPASS As String
    Public Property SNMP_PRIVPROTOCOL As String
    Public Property SNMP_PRIVPASS As String
    ''' <summary>
    ''' Nothing here checks that these three strings hold numbers, so an empty or non-numeric value
    ''' only fails where a caller parses it.
    ''' </summary>
    Public Property SNMP_TIMEOUT As String
    Public Property SNMP_RETRY As String
    Public Property SNMP_PORT As String
    ''' <summary>
    ''' A Boolean property starts as False, so this flag reads False on a new instance until some
    ''' caller sets it.
    ''' </summary>
    Public Property PERFIL_OK As Boolean
End Class
''' <summary>
''' Holds the label strings that the rest of the program compares or shows for each kind of
''' consumable, part and colour.
''' </summary>
Public Class SystemVars
    ''' <summary>
    ''' In VB one As clause at the end of a multi-name declaration applies to every name in it, so
    ''' all of these continued lines declare String fields.
    ''' </summary>
    Public Toner, Ink_Cartridge, Solid_Ink, Drum_Photoconductor, Fuser, Fuser_Oil, Transfer_Unit, Waste_Toner, Maintenance_Kit, _
    Cleaner_Unit, Developer, Developing_Unit, Belt, Belt_Cleaner, Paper_Feed, Document_Feeder, Clean_Document_Feeder_Rollers, _
    Staples, Transfer_Roller, Laser, Image_Transfer_Kit, Image_Unit, Image_Fuser_Kit, Filter, _
    Paper_Dust, Staple_Dust, Waste_Ink, Color_Magenta, Color_Cyan, Color_Black, Color_Black_K2, Color_Black_K1, Color_Yellow, Color_Na, Color_White, _
    Color_Red, Color_Green, Color_Blue, Color_Black_MB1, Color_Black_MB2, Color_Color As String

    ''' <summary>
    ''' These two are typed As Object though they are filled from the same string lookup, so code
    ''' that reads them works with late-bound values.
    ''' </summary>
    Public Spl_Serial_Doc, Spl_Serial_Status_Ok As Object

    'Printers.
    Public Samsung_T2_Roller, Samsung_Tray_1_Retard_Roller, Samsung_ADF_Roller, Samsung_ADF_Rubber_Pad, _
    Samsung_ADF_Retard_Roller, Samsung_MP_Roller, Samsung_Tray_1_Roller, Samsung_MP_Holder_Pad, Konica_Ozone_Filter, Konica_Imaging_Unit, _
    Konica_Transfer_Belt_Unit, Konica_Toner_Filter, Xerox_Transfer_Belt_Cleaner, Xerox_Transfer_Belt, Xerox_Second_Bias_Transfer_Roll, _
    Xerox_Bias_Transfer_Roll, Xerox_Waste_Tray, Xerox_Charge_Corotron, Xerox_Fan_Filter, Lexmark_ITU, Samsung_Image_Unit, _
    Pickup_Roller, Reverse_Roller, Scheduled_Maintenance, Separation_Pad, Maintenance_TA, Maintenance_CA As Object

    'Canon
    Public TransferModule, ColorImagingKit, ADF_Maintenance_Kit, HCF_Maintenance_Kit, MPF_Maintenance_Kit, Color_Developer_Kit, Suction_Filter, Accumulator_Belt, _
    Imaging_Kit As String
    ''' <summary>
    ''' Declared As Object, unlike the String fields around it, though the constructor assigns it a
    ''' looked-up string like the others.
    ''' </summary>
    Public Tray_1_PaperFeeding_Roller_Unit As Object
    Public Toner_Recovery_Box, Toner_Dust_Box, Toner_Staple_Box, Maintenance_Kit_240k, Maintenance_Kit_480k, Multipurpose_Feeder_Roller, Second_Transfer_Roller, ADF_Kit, Developer_Kit, ADF_Retard_Pad As String
    Public Samsung_Tray_2_Roller, Saddle_Staple_Cartridge1, Saddle_Staple_Cartridge2, Toner_Filter, Cleaning_Cartridge, Second_Bias_Transfer_Roll, Transfer_Belt, Transfer_Belt_Cleaner,
    Tray_1_Feed_Roller, Tray_2_Feed_Roller, Tray_3_Feed_Roller, Tray_4_Feed_Roller, Bypass_Tray_Feed_Roller, ChargeCorotron, Odor_Filter,
    HCF1_Tray1_Feeder_Separator_Nudger_Roll, HCF1_Tray2_Feeder_Separator_Nudger_Roll, HCF2_Tray1_Feeder_Separator_Nudger_Roll,
    HCF2_Tray2_Feeder_Separator_Nudger_Roll, Fusing_and_Transfer_Module, Imaging_Unit_Kit, Tray_5_Feed_Roller, Tray_6_Feed_Roller, DADF_Feeder_Roller As Object
    ''' <summary>
    ''' Created empty with the instance; the constructor never fills it, and only CanonWeb adds
    ''' entries.
    ''' </summary>
    Public ModelosCanonWeb As New ArrayList
    ''' <summary>
    ''' A fixed literal, not a ResourceStrings lookup, so its text is the same however the other
    ''' labels are resolved.
    ''' </summary>
    Public Not_Installed As String = "Not_Installed"

    ''' <summary>
    ''' Every assignment is a ResourceStrings.GetString call with a numeric key, so the label texts
    ''' come from that lookup rather than from this file.
    ''' </summary>
    Public Sub New()
        Toner = ResourceStrings.GetString(82397875)
        Ink_Cartridge = ResourceStrings.GetString(82560434)
        Solid_Ink = ResourceStrings.GetString(82560422)
        Drum_Photoconductor = ResourceStrings.GetString(82397851)
        Fuser = ResourceStrings.GetString(82397809)
        Fuser_Oil = ResourceStrings.GetString(82560406)
        Transfer_Unit = ResourceStrings.GetString(82560390)
        Waste_Toner = ResourceStrings.GetString(82560362)
        Maintenance_Kit = ResourceStrings.GetString(82397788)
        Cleaner_Unit = ResourceStrings.GetString(82560348)
        Developer = ResourceStrings.GetString(82560321)
        Developing_Unit = ResourceStrings.GetString(82560305)
        Belt = ResourceStrings.GetString(82560295)
        Belt_Cleaner = ResourceStrings.GetString(82560272)
        Paper_Feed = ResourceStrings.GetString(82560261)
        Document_Feeder = ResourceStrings.GetString(82560756)
        Clean_Document_Feeder_Rollers = ResourceStrings.GetString(82560730)
        Staples = ResourceStrings.GetString(82560702)
        Transfer_Roller = ResourceStrings.GetString(82560684)
        Laser = ResourceStrings.GetString(82397829)
        Image_Transfer_Kit = ResourceStrings.GetString(82560658)
        ' Image_Unit and Samsung_Image_Unit are looked up with the same key, 82407574, so both
        ' receive whatever text that key resolves to.
        Image_Unit = ResourceStrings.GetString(82407574)
        Image_Fuser_Kit = ResourceStrings.GetString(82560637)
        Filter = ResourceStrings.GetString(82560611)
        Paper_Dust = ResourceStrings.GetString(82560606)
        Staple_Dust = ResourceStrings.GetString(82560577)
        Waste_Ink = ResourceStrings.GetString(82560563)
        Color_Magenta = ResourceStrings.GetString(82560547)
        Color_Cyan = ResourceStrings.GetString(82560529)
        Color_Black = ResourceStrings.GetString(82397871)
        Color_Black_K2 = ResourceStrings.GetString(82560522)
        Color_Black_K1 = ResourceStrings.GetString(82561019)
        Color_Yellow = ResourceStrings.GetString(82561000)
        Color_Na = ResourceStrings.GetString(82560999)
        Color_White = ResourceStrings.GetString(82560977)
        Color_Red = ResourceStrings.GetString(82560973)
        Color_Green = ResourceStrings.GetString(82560967)
        Color_Blue = ResourceStrings.GetString(82560947)
        Color_Black_MB1 = ResourceStrings.GetString(82560940)
        Color_Black_MB2 = ResourceStrings.GetString(82560926)
        Color_Color = ResourceStrings.GetString(82560160)
        ' Assigned here alongside the String labels even though both fields are typed Object.
        Spl_Serial_Doc = ResourceStrings.GetString(82406503)
        Spl_Serial_Status_Ok = ResourceStrings.GetString(82560896)
        Samsung_T2_Roller = ResourceStrings.GetString(82560887)
        Samsung_Tray_1_Retard_Roller = ResourceStrings.GetString(82560871)
        Samsung_ADF_Roller = ResourceStrings.GetString(82560832)
        Samsung_ADF_Rubber_Pad = ResourceStrings.GetString(82560819)
        Samsung_ADF_Retard_Roller = ResourceStrings.GetString(82560806)
        Samsung_MP_Roller = ResourceStrings.GetString(82560782)
        Samsung_Tray_1_Roller = ResourceStrings.GetString(82565374)
        Samsung_MP_Holder_Pad = ResourceStrings.GetString(82565346)
        Konica_Ozone_Filter = ResourceStrings.GetString(82565334)
        Konica_Imaging_Unit = ResourceStrings.GetString(82565307)
        Konica_Transfer_Belt_Unit = ResourceStrings.GetString(82565292)
        Konica_Toner_Filter = ResourceStrings.GetString(82565271)
        Xerox_Transfer_Belt_Cleaner = ResourceStrings.GetString(82565240)
        Xerox_Transfer_Belt = ResourceStrings.GetString(82565220)
        Xerox_Second_Bias_Transfer_Roll = ResourceStrings.GetString(82565192)
        Xerox_Bias_Transfer_Roll = ResourceStrings.GetString(82565160)
        Xerox_Waste_Tray = ResourceStrings.GetString(82364896)
        Xerox_Charge_Corotron = ResourceStrings.GetString(82565139)
        Xerox_Fan_Filter = ResourceStrings.GetString(82565625)
        Lexmark_ITU = ResourceStrings.GetString(82565608)
        ' Uses the same key as Image_Unit; changing the key for one of the two fields does not
        ' change the other.
        Samsung_Image_Unit = ResourceStrings.GetString(82407574)
        Pickup_Roller = ResourceStrings.GetString(82565602)
        Reverse_Roller = ResourceStrings.GetString(82565577)
        Scheduled_Maintenance = ResourceStrings.GetString(82565564)
        Separation_Pad = ResourceStrings.GetString(82565528)
        Maintenance_TA = ResourceStrings.GetString(82565519)
        Maintenance_CA = ResourceStrings.GetString(82565492)
        TransferModule = ResourceStrings.GetString(82565469)
        ColorImagingKit = ResourceStrings.GetString(82565443)
        ADF_Maintenance_Kit = ResourceStrings.GetString(82565419)
        HCF_Maintenance_Kit = ResourceStrings.GetString(82565397)
        MPF_Maintenance_Kit = ResourceStrings.GetString(82565887)
        Color_Developer_Kit = ResourceStrings.GetString(82565849)
        Suction_Filter = ResourceStrings.GetString(82565827)
        Accumulator_Belt = ResourceStrings.GetString(82565814)
        Imaging_Kit = ResourceStrings.GetString(82565791)
        Tray_1_PaperFeeding_Roller_Unit = ResourceStrings.GetString(82565761)
        Toner_Recovery_Box = ResourceStrings.GetString(82565735)
        Toner_Dust_Box = ResourceStrings.GetString(82565710)
        Toner_Staple_Box = ResourceStrings.GetString(82565684)
        Maintenance_Kit_240k = ResourceStrings.GetString(82565661)
        Maintenance_Kit_480k = ResourceStrings.GetString(82565638)
        Multipurpose_Feeder_Roller = ResourceStrings.GetString(82566115)
        Second_Transfer_Roller = ResourceStrings.GetString(82566082)
        ADF_Kit = ResourceStrings.GetString(82566049)
        Developer_Kit = ResourceStrings.GetString(82566047)
        ADF_Retard_Pad = ResourceStrings.GetString(82566019)
        Samsung_Tray_2_Roller = ResourceStrings.GetString(82566006)
        Saddle_Staple_Cartridge1 = ResourceStrings.GetString(82565978)
        Saddle_Staple_Cartridge2 = ResourceStrings.GetString(82565947)
        ' Several generic fields reuse a vendor field's key: Toner_Filter shares 82565271 with
        ' Konica_Toner_Filter, and the next lines pair Second_Bias_Transfer_Roll, Transfer_Belt
        ' and Transfer_Belt_Cleaner with the matching Xerox fields.
        Toner_Filter = ResourceStrings.GetString(82565271)
        Cleaning_Cartridge = ResourceStrings.GetString(82565912)
        Second_Bias_Transfer_Roll = ResourceStrings.GetString(82565192)
        Transfer_Belt = ResourceStrings.GetString(82565220)
        Transfer_Belt_Cleaner = ResourceStrings.GetString(82565240)
        Tray_1_Feed_Roller = ResourceStrings.GetString(82565891)
        Tray_2_Feed_Roller = ResourceStrings.GetString(82566378)
        Tray_3_Feed_Roller = ResourceStrings.GetString(82566357)
        Tray_4_Feed_Roller = ResourceStrings.GetString(82566332)
        Bypass_Tray_Feed_Roller = ResourceStrings.GetString(82566311)
        ' ChargeCorotron shares key 82565139 with Xerox_Charge_Corotron, so both fields hold the
        ' same looked-up text.
        ChargeCorotron = ResourceStrings.GetString(82565139)
        Odor_Filter = ResourceStrings.GetString(82566277)
        HCF1_Tray1_Feeder_Separator_Nudger_Roll = ResourceStrings.GetString(82566263)
        HCF1_Tray2_Feeder_Separator_Nudger_Roll = ResourceStrings.GetString(82566213)
        HCF2_Tray1_Feeder_Separator_Nudger_Roll = ResourceStrings.GetString(82566163)
        HCF2_Tray2_Feeder_Separator_Nudger_Roll = ResourceStrings.GetString(82566625)
        Fusing_and_Transfer_Module = ResourceStrings.GetString(82566591)
        Imaging_Unit_Kit = ResourceStrings.GetString(82566558)
        Tray_5_Feed_Roller = ResourceStrings.GetString(82566535)
        Tray_6_Feed_Roller = ResourceStrings.GetString(82566510)
        DADF_Feeder_Roller = ResourceStrings.GetString(82566473)
    End Sub

    ''' <summary>
    ''' Rebuilds ModelosCanonWeb from three looked-up strings and sorts it. The list must be filled
    ''' by this call before any code reads it.
    ''' </summary>
    Sub CanonWeb()
        ' Clearing first lets the method be called more than once; without it each call would
        ' append another three entries and leave duplicates.
        ModelosCanonWeb.Clear()

        ModelosCanonWeb.Add(ResourceStrings.GetString(82555380))
        ModelosCanonWeb.Add(ResourceStrings.GetString(82555647))
        ModelosCanonWeb.Add(ResourceStrings.GetString(82555626))

        ' ArrayList.Sort with no comparer uses the default comparison for the element type, so
        ' these strings end up in culture-aware alphabetical order rather than the order they were
        ' added.
        ModelosCanonWeb.Sort()

    End Sub

End Class

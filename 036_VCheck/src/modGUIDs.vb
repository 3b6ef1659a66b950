' Holds fixed string constants for the rest of the program: a product executable name and GUID
' strings, some grouped as class and interface identifier pairs. None of this code runs; callers
' read the values directly.
Option Strict Off
Option Explicit On

Module modGUIDs

    ''' <summary>
    ''' This is the only Public member; every GUID below is Friend, so it is visible only inside
    ''' this assembly.
    ''' </summary>
    Public Const PRODUCTEXENAME As String = "VelmeVik50"
    Friend Const ASSEMBLY_GUID As String = "68E0A35D-47B6-4B8A-9459-F20DE3B5206F"
    Friend Const INSINIGUID As String = "87CB28DF-6011-4B47-938C-E96D300A7912"
    Friend Const INSDisplaySettingsGUID As String = "BA7E10F4-3BC4-4C50-99AB-3C50C34E53E0"

    ''' <summary>
    ''' Class and interface identifiers come as a pair here, and again for CBusy below; each is a
    ''' distinct GUID string.
    ''' </summary>
    Friend Const CIniClassId As String = "77C06212-A937-4CBD-A2CB-D20FCB97FF86"
    Friend Const CIniInterfaceId As String = "26A02B1A-1EBC-43DB-B917-F2F7789082BA"

    Friend Const enuMousePointers_GUID As String = "C0794393-2666-4746-BAB2-C80C2EDCCFF2"
    Friend Const INSMouseCBGUID As String = "4B3078FC-91EE-4039-840E-A45E1E3D8249"
    Friend Const INSMouseGUID As String = "561FC3A3-9E40-4E6E-A4A1-A5BACDBAC70A"

    Friend Const CBusyClassId As String = "8C73421C-3BE4-4EC3-B8E3-EE8C155268A7"
    Friend Const CBusyInterfaceId As String = "889DF10A-4D39-40CE-884C-ABF35E8603A0"
    Friend Const INSMouseFormGUID As String = "A0E550C6-54B7-4090-9FA6-AC232984F01B"

    Friend Const IOTProcessStatusGUID As String = "A5723C17-B514-4534-9D7C-B47036A79435"

    Friend Const enuOSVersion_GUID As String = "9199761A-3418-4463-B392-0FDB4D4842CD"
    Friend Const enuLineStyle_GUID As String = "32F68F0C-1362-4F6E-8988-FBA758FF112F"
    Friend Const ListItem_GUID As String = "91C342AB-BAD6-4E90-A6BF-352332AECB42"

End Module

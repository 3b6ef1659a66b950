' Holds the identifier strings for this assembly's COM-facing types as compile-time constants: a
' strong-name key file path, an assembly GUID, and a class ID and interface ID for each COM-facing
' class. Every GUID is written as a 36-character hyphenated string without braces, which is the
' form GuidAttribute accepts.
Option Strict Off
Option Explicit On

''' <summary>
''' With no access modifier, the module is Friend, so these constants are visible only inside this
''' assembly.
''' </summary>
Module modGUIDs

    ''' <summary>
    ''' This is an absolute path to the key file, so building with it needs that file at the same
    ''' location.
    ''' </summary>
    Friend Const PROJECT_ASSEMBLY_KEY As String = "U:\VB60\Dlls\OTProcess.snk"
    ''' <summary>
    ''' This identifier is for the assembly as a whole, separate from the per-class IDs below.
    ''' </summary>
    Friend Const ASSEMBLY_GUID As String = "568D129A-2CCC-4F37-AE9A-22F88FB3E862"

    ''' <summary>
    ''' Each class has a pair of constants: its class ID, then the ID of its interface. The two
    ''' values in a pair are different GUIDs.
    ''' </summary>
    Friend Const CAnalyzeClassID As String = "3F587535-CBBF-4453-93D6-D121679182A9"
    Friend Const CAnalyzeInterfaceID As String = "C827E7F9-DDC5-495E-BFEB-8C4BA5B09931"

    Friend Const CAnalyzeServerClassID As String = "AC93572B-A4A7-4ABD-AC65-3C4295FBFB56"
    Friend Const CAnalyzeServerInterfaceID As String = "661D44FE-F4FC-4028-ABD7-5352C4BDBB8F"

    Friend Const CCOTCommodityDataClassId As String = "9F3BAB4E-70E5-47B6-8887-BCAF28EF26C7"
    Friend Const CCOTCommodityDataInterfaceId As String = "7861F365-EEA9-4D9D-9021-F244CB9AD91E"

    Friend Const CCOTDataClassId As String = "271BE5AA-13FD-4DFE-A582-96AD123CC57D"
    Friend Const CCOTDataInterfaceId As String = "2CBB38A9-4FF3-488F-9E4A-4B2330B2450E"

    Friend Const CDataServerClassID As String = "12011E19-6D4C-4445-834B-A9A896CA27F3"
    Friend Const CDataServerInterfaceID As String = "D028D424-CAEB-4948-BEF1-A3EFDF8A216C"

    Friend Const CDPMgrClassID As String = "449B6D42-2907-4E6E-B40E-BC3E1C8413B2"
    Friend Const CDPMgrInterfaceID As String = "38623C99-840B-4C93-87BC-D723C0A8EE5F"

    Friend Const CGeometryClassID As String = "75C67FCD-D2C8-4B21-AE3A-B8B3E91228EB"
    Friend Const CGeometryInterfaceID As String = "9D22A273-880F-4A4C-ACDC-A2CD73ABF4DF"

    Friend Const CGeometryServerClassID As String = "B27DB59B-8CC9-4895-B141-1E279E6C7E92"
    Friend Const CGeometryServerInterfaceID As String = "11A45350-015E-434A-B9F3-86E580437C13"

    Friend Const CGlobalsClassId As String = "D64F53B9-67D3-41EC-B4AF-D10F52DF0A69"
    Friend Const CGlobalsInterfaceId As String = "791B3442-56BF-4995-A45A-97ABBCA303E7"

    Friend Const CGraphicalObjectsClassId As String = "06F7E018-3FFE-43AB-9618-6CB83E049959"
    Friend Const CGraphicalObjectsInterfaceId As String = "6C84C514-5FA8-4B2C-B632-70E266E4B77D"

    Friend Const CPersistenceGOClassId As String = "6A165957-940F-4A0F-A52E-92518CA32094"
    Friend Const CPersistenceGOInterfaceId As String = "4476805C-9917-41FE-A0F6-4F794EEDCAAF"

    Friend Const CProcessGlobalsClassID As String = "4205248D-9258-4A8D-8CD1-CD5C802DA292"
    Friend Const CProcessGlobalsInterfaceID As String = "14ABDCEF-B193-4DD1-94B2-778F8690DFE6"

    Friend Const CProcessLibClassID As String = "6B5586E9-EADC-4F77-B6D3-B6937C349687"
    Friend Const CProcessLibInterfaceID As String = "10DC8897-0E63-475B-AA77-B97F135AA9BA"

    Friend Const CProfileClassID As String = "C281C2A5-DDA3-4103-B2EE-5827EF51047A"
    Friend Const CProfileInterfaceID As String = "6EB62682-5606-4BDA-8170-B415A4AF4D74"

    Friend Const CRTDataClassID As String = "FB20A772-B908-4CB3-814F-D15CC704FA45"
    Friend Const CRTDataInterfaceID As String = "DF19DF85-7AFD-4E55-9D43-FDBAEABE7BFF"

    Friend Const CSeasonalityClassId As String = "92487F78-7C9F-4A0F-9539-511FD1FE572A"
    Friend Const CSeasonalityInterfaceId As String = "B6272F6B-92B3-48D9-9D34-81A5C4A5D08B"

    Friend Const CSeasonalityDataClassId As String = "B46DCF62-6910-4D4C-B31C-1CCBCABF03EF"
    Friend Const CSeasonalityDataInterfaceId As String = "D5AA2236-9AA3-444B-9E1F-7C0E051C656D"

    Friend Const CSecurityClassId As String = "97566127-1567-4BD5-89EC-C0073E1722CE"
    Friend Const CSecurityInterfaceId As String = "99783B35-22F4-4061-AFD2-58357490FCDE"
    ''' <summary>
    ''' CSecurity is the only class with a third constant, an event ID that sits next to its class
    ''' and interface IDs.
    ''' </summary>
    Friend Const CSecurityEventID As String = "7A67AA45-6954-426C-B0DD-D3E8B7819A20"

    Friend Const CSymbolClassID As String = "DF11FA38-0D2D-4D44-9FC1-942AB9D7C9F4"
    Friend Const CSymbolInterfaceID As String = "0E90CDE8-5286-4B2A-8705-14E050730761"

    Friend Const CSymbolMgrClassID As String = "BA85EDBE-78D8-4501-830E-3D0EFA9ABEFC"
    Friend Const CSymbolMgrInterfaceID As String = "1466D304-5E4F-4728-AA9C-E826768914B4"

    Friend Const CTransformClassID As String = "0BA8ECB5-4D4F-4873-97C8-6FF734399CDF"
    Friend Const CTransformInterfaceID As String = "299D5A0A-BC1B-4FD3-8556-72518C666E45"

    ''' <summary>
    ''' This entry has no matching class ID and uses a _GUID suffix instead of the
    ''' ClassID/InterfaceID naming.
    ''' </summary>
    Friend Const IGroup_GUID As String = "59596198-2385-450D-8EEE-8D38F16FA78B"

End Module

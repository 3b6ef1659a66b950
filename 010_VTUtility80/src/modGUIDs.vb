Option Strict Off
Option Explicit On

''' <summary>
''' Fixed identifier strings for the library's assembly, user controls, classes, enums, types and
''' shared interfaces. Each value names exactly one item, so it must stay unique in this module.
''' Once an identifier is in use, changing its text makes it a different identifier to anything that
''' matches on it.
''' </summary>
Friend Module modGUIDs
#Region "Assembly GUID"
    Friend Const ASSEMBLY_GUID As String = "0B788E13-98ED-4D2D-9BAB-DF23C415CCFA"  'This module must be entered w/ the ".ocx" file start in "unSASAll.vbp"
#End Region

#Region "Usercontrols GUIDs"
    ''' <summary>
    ''' User controls and enums take a single constant with the _GUID suffix. Classes below take a
    ''' ClassId and InterfaceId pair, and CContextMenu, CMenuItem and ctlCmbPC add a third EventID.
    ''' </summary>
    Friend Const ctlDropDownButton_GUID As String = "320C2BD4-42DA-43C9-82FA-218972426524"  'Global GUID Recognized by Versioning
    Friend Const ctlHistogramPlot_GUID As String = "E1A12CC4-FBC6-40D1-8690-8D092C8F42A7"  'Global GUID Recognized by Versioning
    Friend Const ctlCurvePlot_GUID As String = "77F7F381-1CD3-4708-A35F-A3B6559FD3F8"  'Global GUID Recognized by Versioning
    Friend Const ctlPlottableSettings_GUID As String = "467B1C22-F77F-4D78-912B-A5C8BD999246"  'Global GUID Recognized by Versioning
    Friend Const ctlThreadSynch_GUID As String = "40789D37-D4C8-4AC6-B033-E25B49973181"  'Global GUID Recognized by Versioning
#End Region

#Region "Classes GUIDs"
    ''' <summary>
    ''' The class and interface identifiers of one class must differ from each other. Neither may be
    ''' reused for another class, or the two could not be told apart.
    ''' </summary>
    Friend Const CBusyClassId As String = "D3FAFF2F-075B-49C4-8D0F-F2AD48C2D647"  'Global GUID Recognized by Versioning
    Friend Const CBusyInterfaceId As String = "CF9599F5-9A98-4B2E-AE5D-54FF19D41016"  'Global GUID Recognized by Versioning

    Friend Const CContextMenuClassId As String = "F451E1CB-8CE7-46E6-AC53-6F3C60DC2341"  'Global GUID Recognized by Versioning
    Friend Const CContextMenuInterfaceId As String = "F610E5DB-913F-4061-BCDD-19AB950A5AE2"  'Global GUID Recognized by Versioning
    Friend Const CContextMenuEventID As String = "9661DCA1-51CE-4F2A-A234-9189964522AE"  'Global GUID Recognized by Versioning

    Friend Const CGlobalsClassId As String = "316A9533-0AE4-4535-8E22-E94E09402D35"  'Global GUID Recognized by Versioning
    Friend Const CGlobalsInterfaceId As String = "494AFC01-1A28-4DD0-8439-EC942F5E6960"

    Friend Const CIniClassId As String = "090E2443-89EE-40A7-9591-E7F29EEB605A"  'Global GUID Recognized by Versioning
    Friend Const CIniInterfaceId As String = "F574944A-ACE0-4276-A349-146B05E613DE"  'Global GUID Recognized by Versioning

    Friend Const CMenuItemClassId As String = "1CB1915C-6E04-4CE9-B655-C21700917E0E"
    Friend Const CMenuItemInterfaceId As String = "6C4369AC-25A1-4ED7-B4F3-593273FBC40F"
    Friend Const CMenuItemEventID As String = "3D1C4F15-7683-4B55-9226-67C32D92DFE0"
    'Purpose:   This enables Add-In objects to communicate with the System Menu.
    '(Use ctlMenuItem to create items on Menu; *Not* CMenuItem).
    'Business:  Names and ClassIds of objects
    'Added for 5.0.6

    Friend Const CPeriodClassId As String = "4E4B2ADA-AA33-4E54-923C-63180FBA5AFF"  'Global GUID Recognized by Versioning
    Friend Const CPeriodInterfaceId As String = "7C51EF20-0318-429D-9905-72975179EDC3"  'Global GUID Recognized by Versioning

    Friend Const CPlotTemplateCollectionClassId As String = "F0C06B2D-2C15-4F00-9136-D6480813028C"  'Global GUID Recognized by Versioning
    Friend Const CPlotTemplateCollectionInterfaceId As String = "ABF32D0F-58BF-4C9D-9FA4-482A77538B00"  'Global GUID Recognized by Versioning

    Friend Const CPluginsClassId As String = "BBD190DD-D7C0-4A10-A2A7-069C7839DE7A"  'Global GUID Recognized by Versioning
    Friend Const CPluginsInterfaceId As String = "DF70999C-8334-4EC5-8A0C-B9AACE472EAC"

    Friend Const CProfitDataClassId As String = "D8DCDC68-C74F-4955-8A98-289C62980CBA"  'Global GUID Recognized by Versioning
    Friend Const CProfitDataInterfaceId As String = "E45A50A2-B847-4C48-88BF-B9A0D9DD8677"

    Friend Const CSecurityDescriptorClassId As String = "EC74390C-634F-4529-B02E-28D6B95764A2"  'Global GUID Recognized by Versioning
    Friend Const CSecurityDescriptorInterfaceId As String = "73673F0B-2C2A-4652-89FE-1CC7B6DBC0EF"  'Global GUID Recognized by Versioning

    Friend Const CSignalsClassId As String = "EA4BC217-1E7C-423F-B7B7-DEE07362CAEE"
    Friend Const CSignalsInterfaceId As String = "55708923-9689-4208-A60C-D89607A36833"

    Friend Const CSQLClassId As String = "0273B278-52EB-46A8-AB63-5D88A5432799"  'Global GUID Recognized by Versioning
    Friend Const CSQLInterfaceId As String = "5FB4F9B2-AE34-4CF5-BF62-80B362889AF6"  'Global GUID Recognized by Versioning

    Friend Const ctlCmbPCClassId As String = "4A3D90F1-43A2-4ECD-BEA5-706FE406F682" 'Global GUID Recognized by Versioning
    Friend Const ctlCmbPCInterfaceId As String = "4391AA11-AF85-4185-8079-1B3B0A2B5026" 'Global GUID Recognized by Versioning
    Friend Const ctlCmbPCEventID As String = "1015A050-6388-40CB-98E6-84F61A768FB7" 'Global GUID Recognized by Versioning

    Friend Const CUtilityClassId As String = "D84A19F5-D0A1-4DB0-94DD-8BAA823E9946"  'Global GUID Recognized by Versioning
    Friend Const CUtilityInterfaceId As String = "874A94C0-790B-450A-9EBE-EFC9D0C6F332"  'Global GUID Recognized by Versioning

#End Region

#Region "Enums GUIDs"
    Friend Const enuMultiSelect_GUID As String = "15807306-4CF4-4DB7-A619-66E9FD234F9D"
    'Purpose:   MultiSelect Flags used by ctlListView
    Friend Const enuOSVersion_GUID As String = "B7D1C1F8-823B-4334-9123-61CBE5577629"
    'Purpose:   OS Version Flag for use with Util Function: GetOSVersion

    Friend Const enuCPeriodDescription_GUID As String = "C18E1415-FBDF-466F-9C80-C2DBE80212AE"
    'Purpose:   Defined the full or abreviated description type.

    Friend Const enuSigSign_GUID As String = "4510DD6C-C227-4C87-815B-F715422E86EA"  '*** Do Not Use

#End Region

#Region "Types GUIDs"
    ''' <summary>
    ''' Type identifiers follow the same _GUID naming as the controls and enums, one constant per
    ''' type.
    ''' </summary>
    Friend Const ListItem_GUID As String = "A062CD47-19EE-47B6-ACBA-69C817E94DE5"

    Friend Const TypeProfit_GUID As String = "4FBAF294-DCE3-4256-BBC2-1E858BEFF2A4"

    Friend Const TypeProfitStats_GUID As String = "28E6C677-7424-4758-BA1D-8DA921ECA54F"

#End Region

#Region "New Classes"
    Friend Const CProfileClassID As String = "1D8ECFCC-19F1-43CA-B435-1CFAD1191B5F"
    Friend Const CProfileInterfaceID As String = "C8644815-B3B9-475E-AB89-E25BB297CD91"

    Friend Const CSortClassID As String = "69E47FEA-88AD-4BCA-B66B-236F76D1C892"
    Friend Const CSortInterfaceID As String = "12875E66-6299-48EF-AC17-85357C2AFA24"
    'Added for 5.0.7

    Friend Const CClipBoardClassId As String = "B64F89CB-F1B2-4804-813F-D9BCD1752648"
    ''' <summary>
    ''' This value mixes in lower-case hex digits. GUID parsing ignores case, but a plain ordinal
    ''' string comparison against an upper-case form of it would not match.
    ''' </summary>
    Friend Const CClipBoardInterfaceId As String = "BB5C8EEC-BC32-401d-A7A0-EF27F7EA491F"
    'Added for 5.1.2
#End Region

#Region "Sidekick (comptrade v5) guids"
    ''' <summary>
    ''' IStrategyManager and ITradePeriodMgr are the interface types of goVote and goTradePeriodMgr
    ''' in modUtilityMain.
    ''' </summary>
    Friend Const IStrategyManager_GUID As String = "E72BBB33-9E3F-4B7B-A909-AB98ECA67397"
    Friend Const ITradePeriodMgr_GUID As String = "0B37A232-3D7C-4F18-B453-CD5D652E05DB"
    'NOTE: tp manager
    Friend Const ITradePeriodNotify_GUID As String = "DED148D2-3F63-48BA-A81F-90CE6B5332B6"
    'NOTE: tp notifications
#End Region
End Module

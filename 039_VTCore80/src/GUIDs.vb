''' <summary>
''' Supplies constants and shared arrays for the core assembly: GUID strings that give classes,
''' forms, controls and enumerations their COM identity, DLL name prefixes with their matching
''' suffixes, and a data file name. The module has no methods; other code reads these by name, and
''' frmUpdateRelease passes its ClassID/InterfaceID pair to a ComClass attribute. The GUIDs must
''' stay Const to be used as attribute arguments, because those accept only compile-time constants.
''' Every member is Friend, so none of them is visible outside this assembly. masProjectDLLs,
''' masSystemDLLs and masProjectEnds are plain fields, not ReadOnly, so any code in the assembly can
''' replace or edit them, and it must keep them aligned.
''' </summary>
Module modGUIDs

    ' ================================================================================
    '   Module:         modGUIDs (Core)
    '
    '   Level:          Global object class. Root-level.
    '
    '   Description:    This module contains the GUIDs (globally-unique identifiers) for
    '                   the project, the project interfaces, the project events, as well
    '                   as other essential project-level constants.
    '
    '   Functions:      -none-
    '
    '   Properties:     -none-
    ' ================================================================================

    ' ================================================================================
    '   Global Constants
    ' ================================================================================
    Friend Const PROJECT_ASSEMBLY_KEY As String = "V:\VB60\Dlls\Core.snk"
    '--- Default languageID (should come after all other dlls)
    Friend ReadOnly msLanguageDll() As String = {"\Dlls\VTLanguage80.dll"}

    '--- NOTE: msProjectDlls() and msProjectEnds() should be the same length and delimited in the same order
    Friend masProjectDLLs() As String = {"OTIndi2005.", "OTIndi2006.", "OTIndi2007.", "OTIndi2008.", "OTIndi2009.", "VTIndi30.", "VTIndi40.", "VTIndi50."}
    ''' <summary>
    ''' Like masProjectDLLs, this array has eight entries, and the entry at index n goes with index
    ''' n of the other two arrays. The trailing dot is part of each string, so any comparison
    ''' against these entries has to include it.
    ''' </summary>
    Friend masSystemDLLs() As String = {"OTSystems2005.", "OTSystems2006.", "OTSystems2007.", "OTSystems2008.", "OTSystems2009.", "VTSystems30.", "VTSystems40.", "VTSystems50."}
    ''' <summary>
    ''' For every index from 0 to 7, masProjectEnds(n) is exactly the tail of both masProjectDLLs(n)
    ''' and masSystemDLLs(n). For example, index 5 is "30.", which is the last three characters of
    ''' both index-5 names. Inserting into or reordering only one array breaks this pairing.
    ''' </summary>
    Friend masProjectEnds() As String = {"2005.", "2006.", "2007.", "2008.", "2009.", "30.", "40.", "50."}

    ''' <summary>
    ''' This value starts with a backslash, as the msLanguageDll entry does. Appending it to a
    ''' folder path that has no trailing separator gives a full file path. Appending it to a path
    ''' that already ends in one doubles the separator.
    ''' </summary>
    Friend Const OTMDB As String = "\VelmeVik.otd"
    ''' <summary>
    ''' The ClassId and InterfaceId constants form a pair for one COM-visible class. They are
    ''' written without braces, as ComClassAttribute takes them. Each value must differ from every
    ''' other GUID in this module, because COM looks up classes and interfaces by these identifiers.
    ''' </summary>
    Friend Const CBookClassId As String = "C5BE16EF-2FC0-421D-BD5E-2F262ED73EAB"
    Friend Const CBookInterfaceId As String = "96507860-1CB6-4E05-A88D-5F34B706D1B9"
    Friend Const CChartClassID As String = "70F3A3BD-8C95-43BB-972A-DE0919C8618B"
    Friend Const CChartInterfaceID As String = "CF27C4D8-A5F6-4DD8-B5EC-5B56A70B9F6E"
    ''' <summary>
    ''' A third, event GUID appears only for some types. ComClassAttribute takes it as an optional
    ''' third argument, and a type that has no EventID here passes only the first two.
    ''' </summary>
    Friend Const CChartEventID As String = "1D5C7D8A-4FB8-4639-A6A2-DBCFC57082B2"
    ''' <summary>
    ''' Each group shares the name of its owning type as a prefix. The suffix (ClassID, InterfaceID
    ''' or EventID) tells which ComClass argument the value fills.
    ''' </summary>
    Friend Const CChartTemplateClassID As String = "80FA54DD-1BD5-49D8-BCCD-4D614FBCE280"
    Friend Const CChartTemplateInterfaceID As String = "CFBDDB16-C79D-428E-83A2-CBBB9039279F"
    Friend Const CChartTemplateEventID As String = "A8D38059-48AC-4570-B724-FD97EF68088A"
    Friend Const CChartTemplateMgrClassID As String = "EC1E25BE-552D-4863-8E7E-DE0886EE04E2"
    Friend Const CChartTemplateMgrInterfaceID As String = "17339A10-D2B8-43DC-9E3D-E721A6BC2F61"
    ''' <summary>
    ''' Changing a GUID that has already been registered gives the type a new COM identity. Clients
    ''' bound to the old value then no longer find it, so existing values should be left as they
    ''' are.
    ''' </summary>
    Friend Const CCoreLibClassID As String = "89763FFD-9868-4E81-9726-4F4341086DA6"
    Friend Const CCoreLibInterfaceID As String = "7DE9B096-466D-4965-A7E4-C677F9CA8E42"
    Friend Const CPageClassId As String = "0207F81D-6A25-404F-8664-3F0C694827BA"
    Friend Const CPageInterfaceId As String = "B1C115E5-804B-40D7-A482-E2D6106194F6"
    Friend Const CSeasonalityClassID As String = "7ACD13D1-6045-403B-B70F-1E66A1E7C5DF"
    Friend Const CSeasonalityInterfaceID As String = "B8786A23-06BC-4758-B31B-9C7B08FEAEFB"
    Friend Const CSymbolImportClassID As String = "CD741A16-46AF-4DA4-A329-E86128A26E3C"
    Friend Const CSymbolImportInterfaceID As String = "A8835ECA-8571-4E71-AFE7-9F497D3E2643"
    Friend Const CTestingClassId As String = "71AA69A5-6347-4529-94ED-FCE8EB7DEF41"
    Friend Const CTestingInterfaceId As String = "84D07E62-6CB1-44B3-8831-F2CF5363E48B"
    ''' <summary>
    ''' This pair is separate from the frmTransformMultiplier pair further down. The C-prefixed
    ''' class and the form with the same base name are distinct COM types, so each needs its own
    ''' GUIDs.
    ''' </summary>
    Friend Const CTransformMultiplierClassID As String = "F07C50C5-1771-4939-BE8A-673D8E4F8247"
    Friend Const CTransformMultiplierInterfaceID As String = "854C5194-A8ED-4430-B890-E753DA7D7F03"

    '--- Class GUIDs
    Friend Const frmAboutClassID As String = "A3437EA6-3A1A-4210-B3BE-1D2453D333A9"
    Friend Const frmAboutInterfaceID As String = "EAF00D12-B1DD-47E3-AA5B-057AD3F77580"
    ''' <summary>
    ''' Forms get their COM identity the same way the C-prefixed classes do, with the class GUID
    ''' first and the interface GUID next.
    ''' </summary>
    Friend Const frmChartClassID As String = "D506B701-5DD1-4E44-A652-87D372F79FCB"
    Friend Const frmChartInterfaceID As String = "EB01DC5A-2711-42FB-B073-7D93C352AE52"
    Friend Const frmChartEventID As String = "DA22F425-86D9-403E-9F16-B58333CD9986"
    Friend Const frmChartFloatingClassID As String = "1AEA98B6-65CC-411B-98E7-DABDEA9E6553"
    Friend Const frmChartFloatingInterfaceID As String = "AA1B8380-A0B8-404B-AC5B-9BF80C4A0A77"
    Friend Const frmChartFloatingEventID As String = "B08D11E1-B0EB-4057-B1B4-4218C9AD08E9"
    Friend Const frmChartOptionsClassID As String = "505665B2-5065-4032-90DD-84081C1710F3"
    Friend Const frmChartOptionsInterfaceID As String = "428D18EE-5104-4A4A-AE62-50AE57DCE0CB"
    Friend Const frmConfirmConnectionClassID As String = "10324473-84E7-4CF8-9F93-FC16DC0B118A"
    Friend Const frmConfirmConnectionInterfaceID As String = "FC1E3B4F-4260-48C0-B9FF-A5DBDBD80CCC"
    Friend Const frmDateBookmarksClassID As String = "3102612E-258A-4B04-82A7-6D07294284C0"
    Friend Const frmDateBookmarksInterfaceID As String = "0AF7CCB7-A372-4465-9A55-75FCDF569D4D"
    Friend Const frmDataPeriodsAddClassID As String = "7DAAF17C-55A7-4B56-80E9-19AE74552AFE"
    Friend Const frmDataPeriodsAddInterfaceID As String = "A020C35B-B1B5-4F20-B1D6-FDCD23BB73DD"
    Friend Const frmEditClockOptionsClassID As String = "5541CD43-4F51-4DA6-BD45-A47A92A5E8F5"
    Friend Const frmEditClockOptionsInterfaceID As String = "DA1F90D3-48F4-4B17-A6A2-74BB454D2051"
    Friend Const frmEditMapPropertiesClassID As String = "5EF80B34-6BC2-46CA-BCDE-8DE2B9D7BAB6"
    Friend Const frmEditMapPropertiesInterfaceID As String = "1BFAE91A-D6C1-4E6E-B40E-9D0A5AF68CE3"
    Friend Const frmEditMapPropertiesEventID As String = "231096D1-22FC-4B34-ACE2-BC012D903CAA"
    Friend Const frmEditTransformClassID As String = "685A50B6-1903-4EDF-A378-9BC9FCFBE264"
    Friend Const frmEditTransformInterfaceID As String = "CB1BFE2A-F822-49EB-AC3F-BE05E8D53C6D"
    Friend Const frmGetMyCDKeysClassID As String = "D5618E07-7BCA-4884-9EE3-D02E4743F93F"
    Friend Const frmGetMyCDKeysInterfaceID As String = "66828FBA-ADEC-4824-8368-C84289EA1EF2"
    ''' <summary>
    ''' The casing of the suffix varies between groups (Id vs ID). VB identifiers are not
    ''' case-sensitive, so references resolve whichever casing they use, but two names that differ
    ''' only in case would collide.
    ''' </summary>
    Friend Const frmImportSettingsClassId As String = "DEDB74CD-99C6-4CD8-B300-21EAFD1757EF"
    Friend Const frmImportSettingsInterfaceId As String = "833BE540-4F9F-412F-88F6-6BBE325621F1"
    Friend Const frmLabModeBeginClassID As String = "8ABAD075-2111-42F7-8644-DA174AA3ECA3"
    Friend Const frmLabModeBeginInterfaceID As String = "19273FD7-48B0-4101-AD76-55C81B63D942"
    Friend Const frmMsgBoxDontShowAgainClassId As String = "0F964CAC-2E73-4532-9205-9DAF1576AD72"
    Friend Const frmMsgBoxDontShowAgainInterfaceId As String = "6ED9AA1F-B8E7-45D4-A656-9FF62B6C7F6E"
    Friend Const frmOptionsClassID As String = "39014CF6-7066-40E7-AE98-E6B71D96DCA0"
    Friend Const frmOptionsInterfaceID As String = "E5BEF5FC-5539-4DFB-BDC6-3B2D0F22BA80"
    Friend Const frmPlottableSettingsClassId As String = "E08034BE-09BF-4826-B594-DBCDFEE4522B"
    Friend Const frmPlottableSettingsInterfaceId As String = "3F2AF6DC-851E-436F-AD67-83A48DFE78E9"
    Friend Const frmPositionOptionsClassID As String = "F5726C29-7896-4F24-87D3-03087574349D"
    Friend Const frmPositionOptionsInterfaceID As String = "5B0C1F5A-80F6-4B62-AC93-6E6454BF81A1"
    Friend Const frmPositionOptionsEventID As String = "B7493FF7-CFB9-4CD6-A099-C13097AEA6F6"
    Friend Const frmQuickStartClassID As String = "7C8C99CC-19B3-4625-A18D-7E98A1CA3022"
    Friend Const frmQuickStartInterfaceID As String = "94314D51-48B6-4132-B715-04B700F8543A"
    Friend Const frmSelectSymbolLocClassId As String = "9699E94F-6CA1-4BA9-9673-34F5C9D06FBF"
    Friend Const frmSelectSymbolLocInterfaceId As String = "7392819E-EE8E-44A3-942B-AC9D394F25D7"
    Friend Const frmServerSettingsClassID As String = "3A4CFFFC-8FB8-4F07-9597-FB193FF8562E"
    Friend Const frmServerSettingsInterfaceID As String = "1ADB3BF4-1ABF-4C23-8852-1A620CFEB51A"
    Friend Const frmServerSettingsEventID As String = "752261D2-6793-4171-AE32-B64CF6C689BF"
    Friend Const frmStrategyNewClassID As String = "2D7DE315-5877-4911-963C-6E7C4E135358"
    Friend Const frmStrategyNewInterfaceID As String = "3C4A2B70-593A-4BCD-8B4C-171C6D15AA28"
    Friend Const frmToDoListClassId As String = "CC8217CA-1EEE-4A06-B099-FFB1B81850FA"
    Friend Const frmToDoListInterfaceId As String = "AA8FC974-1CE1-41B4-8FD9-4C7608C95CAF"
    Friend Const frmTransformMultiplierClassID As String = "F16B9B5D-168D-4205-AE61-8B833AE8F180"
    Friend Const frmTransformMultiplierInterfaceID As String = "44ED192D-4719-4621-9137-B62CFF2A188F"
    Friend Const frmTimeframesClassID As String = "EDCB464A-B3A7-4A0F-B55F-45CF26575C6B"
    Friend Const frmTimeframesInterfaceID As String = "99DF20DD-A4F8-4726-A19D-BF62C4F2F159"
    ''' <summary>
    ''' The ComClass attribute on frmUpdateRelease uses these two values. That attribute receives
    ''' only a class GUID and an interface GUID.
    ''' </summary>
    Friend Const frmUpdateReleaseClassID As String = "E6C6764E-A68D-4B2E-87B2-1BCCA31D84B0"
    Friend Const frmUpdateReleaseInterfaceID As String = "CD72C524-0AB3-4C78-A251-26BE8FA24798"


    '--- Interface IDs
    Friend Const IVTMDIMain_GUID As String = "73EB0F46-1BFC-4FC9-B737-5E254E73EC15"
    ''' <summary>
    ''' These are standalone identifiers: one GUID per name, with no class or event partner.
    ''' </summary>
    Friend Const IVTEXE_GUID As String = "02381F60-1C54-40C6-AE39-D6E03C8D7E77"
    Friend Const IVTMDIMainUI_GUID As String = "5F828AFB-9E38-47D6-973E-9B512C1F0DEF"
    Friend Const IVTLaunch_GUID As String = "51ADB807-FB1F-4FC4-BFE1-667E0AD7A7BE"
    ''' <summary>
    ''' From here on, the entries are again class, interface and event groups for C-prefixed types.
    ''' </summary>
    Friend Const CSecurityClassId As String = "76F07F2F-C395-429D-A06D-8C33B525D42A"
    Friend Const CSecurityInterfaceId As String = "D7B19CFF-918A-4881-B57D-9A098B067E4F"
    Friend Const CSecurityEventID As String = "B8BEA35A-10EB-45EE-AB16-EE92BCEBF086"
    Friend Const CSecurityDescriptorClassId As String = "8913827E-DD31-4918-A019-C0489F4818BB"
    Friend Const CSecurityDescriptorInterfaceId As String = "8649C5AB-710A-4DC1-B835-1050A8B94919"
    Friend Const CDirectoryTreeClassID As String = "433A43B4-8E6A-4C62-B612-7B55F90E87AA"
    Friend Const CDirectoryTreeInterfaceID As String = "25ECF4BC-7B30-4013-A0DA-132355A51BB5"

    '--- control GUIDs
    Friend Const ctlCmbPC_GUID As String = "732FFCD2-FC6F-41CF-816D-B050BD9BB27E"
    ''' <summary>
    ''' This is a single identifier per control name, like ctlCmbPC_GUID. ctlCmbPC also has its own
    ''' ClassId/InterfaceId/EventID group below, and all of those values are different.
    ''' </summary>
    Friend Const ctlPlottableSettings_GUID As String = "FF05A7C0-A41D-48B9-998A-5F763E19DFAA"

    Friend Const CPlotTemplateCollectionCoreClassId As String = "76261B9C-7985-48CB-B25D-4ADF1E39570B"
    Friend Const CPlotTemplateCollectionCoreInterfaceId As String = "E1D43F43-B966-4B8C-BA4E-0F2D789FF763"
    Friend Const ctlCmbPCClassId As String = "6F7753F9-5171-4C6A-8FD1-547A31593DD1"
    Friend Const ctlCmbPCInterfaceId As String = "F199E52E-BE63-4BA5-8CC4-4905F8F2B628"
    Friend Const ctlCmbPCEventID As String = "44259A8D-3DAB-4515-9C1C-0B01C2D2DBF5"
    Friend Const frmForexContractClassID As String = "3A00C03C-46D5-43D6-9743-611CD3BCCB4C"
    Friend Const frmForexContractInterfaceID As String = "0127441D-3B20-42CD-A1F3-B082BF02D260"
    Friend Const frmForexContractEventID As String = "D4B6C13F-2C6C-4273-9CEB-B8CAA7084FD8"
    Friend Const frmSymbolListClassId As String = "3C74E1F9-30E6-4000-85C5-CB52EDC49F0A"
    ''' <summary>
    ''' The name ends in a lowercase "id". Callers may still write frmSymbolListInterfaceId, because
    ''' names are matched without regard to case.
    ''' </summary>
    Friend Const frmSymbolListInterfaceid As String = "03C590EB-6E28-4107-8768-BB2FC127FDFB"
    Friend Const frmAddGroupClassID As String = "C3126C50-6739-416C-8F4A-68484776F749"
    Friend Const frmAddGroupInterfaceId As String = "381244E8-944C-4C43-93D4-8878893DB20C"
    Friend Const frmAddGroupEventID As String = "E1AC0221-75CC-4BE3-97B8-EADACE38AF49"
    Friend Const frmAddLeadingIndicatorClassID As String = "F4104F6B-D0B7-4E33-BFDA-CF2EDB1CAAD2"
    Friend Const frmAddLeadingIndicatorInterfaceID As String = "A6962DE3-3C3C-4A57-A8FB-78A8FAEF3DD5"


    ''' <summary>
    ''' Each enumeration name gets one GUID, with no interface or event partner.
    ''' </summary>
    Friend Const enuEditChartGUID As String = "0674FCE3-C2E7-48BF-9483-F8BF81EBE10F"
    Friend Const enumQuestionStyleGUID As String = "061802EC-0C9A-4A8D-B726-45451FB23A0D"
    Friend Const enumQuestionResultGUID As String = "A00989DA-2731-45A3-8E76-B96141B3FA53"
    Friend Const enuTemplateCategoryGUID As String = "F9A0B641-4A56-4F3B-AA4F-BC1F267C1510"
    Friend Const enuTemplateUpdateGUID As String = "68943126-5E73-4B8E-A0BD-C6B5B6B61833"

    ''' <summary>
    ''' These last groups follow the same ClassID/InterfaceId pairing. A new type should get freshly
    ''' generated values rather than copied ones, because duplicates would make two types share one
    ''' COM identity.
    ''' </summary>
    Friend Const CDataSettingsClassID As String = "FE006000-4AA3-4B5D-8431-7E437CCFE141"
    Friend Const CDataSettingsInterfaceId As String = "8C601A15-D6E3-4145-A73C-00A11459DE4D"
    Friend Const CMoneyZoneClassID As String = "B96664A7-6D30-4359-96B0-5E29B9291BE5"
    Friend Const CMoneyZoneInterfaceID As String = "F7B2E789-F281-42C7-B65F-8EC6B933BE8F"

End Module

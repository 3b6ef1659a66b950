' Holds the fixed identifiers, as GUID strings, for the assembly and for the library's classes,
' interfaces, enums and structures, grouped under banner comments by the subsystem each belongs
' to. Every member is a Friend constant of a module, so code in this assembly reads a value by
' name, and code outside the assembly cannot see it. Nothing here runs or keeps state, and each
' constant is a plain literal, so it can stand wherever VB requires a constant expression. There
' is no call order to respect. The only rules are the ones each value carries: its exact spelling,
' its fixed form, and its distinctness from every other id.
Option Strict Off
Option Explicit On

'Official GUIDs for all GrandMaster interfaces, structs and classes


Friend Module modGUIDs

    ''' <summary>
    ''' This value matches the Namespace declared above. Renaming either one without the other
    ''' leaves the two out of step.
    ''' </summary>
    Friend Const BASE_NAMESPACE = "VTBase80"
    '=================================================================
    '=================================================================
    'Assembly ID
    '=================================================================
    '=================================================================
    Friend Const ASSEMBLY_GUID = "BE6BFAE1-8EA6-45CA-B396-B9C81B417CD0"
    '=================================================================
    '=================================================================
    '== start class/interface id's
    '=================================================================
    '=================================================================
    'CBaseLib
    Friend Const CBaseLibClassId = "BC37C97A-FE3F-4917-9E60-C78E64C3221A"
    ''' <summary>
    ''' A class and its interface each get their own id. The two values must differ, because COM
    ''' keeps class ids and interface ids as separate registered identities.
    ''' </summary>
    Friend Const CBaseLibInterfaceId = "7430F768-EB95-404E-9D70-3A36259F616C"
    'CGlobals
    Friend Const CGlobalsClassId = "69A28DFC-C6B4-4E72-B270-06AB4D7B0FAA"
    ''' <summary>
    ''' Every constant here is declared without an As clause, so it takes the String type of its
    ''' literal. Each value is written in the 36-character form 8-4-4-4-12 of hex digits, with no
    ''' braces. The Guid constructor and Guid.Parse accept this form directly.
    ''' </summary>
    Friend Const CGlobalsInterfaceId = "85F6BA42-27E9-4708-BDEB-F84F11DE099A"
    '=================================================================
    '=================================================================
    '== start core interface id's
    '=================================================================
    '=================================================================
    'Conditional Trading Modules
    Friend Const INSAnalyzeNotifyGUID = "AEC51091-288C-4A93-82CD-9C90FC21501D"
    ''' <summary>
    ''' These values are compiled into every use site as constants. A component that was built and
    ''' registered against an old id does not follow an edited value here. To COM, changing an id
    ''' means a different interface, not a renamed one.
    ''' </summary>
    Friend Const INSDisplaySettingsGUID = "E80C6BE1-893D-4FD9-B920-B4BEDF12A2A9"
    ''' <summary>
    ''' INSDPGUID and IOTDPGUID in the equity group share the DP stem but hold different values, so
    ''' swapping one name for the other at a use site would silently point at another interface.
    ''' </summary>
    Friend Const INSDPGUID = "C3526EE1-CB76-47EF-8342-B2DF46B0070F"
    ''' <summary>
    ''' INSIndicatorGUID and INSIndicatorLibGUID are two separate ids. The Lib suffix marks a
    ''' different item, and nothing in this module derives one value from the other.
    ''' </summary>
    Friend Const INSIndicatorGUID = "F2D1CDE9-A4A9-4BCB-B962-87A2D24ED8B1"
    ''' <summary>
    ''' A value here is only a string until something parses it. New Guid(String) or Guid.Parse
    ''' throws FormatException on a bad digit or a wrong length, and that shows up at run time, not
    ''' when this module compiles.
    ''' </summary>
    Friend Const INSIndicatorLibGUID = "1A1B7A3D-27E7-42ED-9362-408F3E03A893"
    ''' <summary>
    ''' Each id is fixed text and no value is computed. A new entry needs its own generated value,
    ''' because copying a neighbouring line and keeping its value breaks the uniqueness rule.
    ''' </summary>
    Friend Const INSLoadSaveGUID = "1A0D20F5-D9E1-44E7-9526-E6D41B0EBA3C"
    ''' <summary>
    ''' The fixed length is easy to check by eye: 8 + 4 + 4 + 4 + 12 gives 32 hex digits, and the
    ''' four hyphens bring it to 36 characters, as in this line.
    ''' </summary>
    Friend Const INSMeasureGUID = "D8838352-359D-408E-BDB6-85E5EB3628FA"
    ''' <summary>
    ''' INSMouseGUID, INSMouseCBGUID and INSMouseFormGUID are three distinct ids for three items;
    ''' the shared prefix only groups them for the reader.
    ''' </summary>
    Friend Const INSMouseGUID = "D10182F3-F7DD-4F65-AE85-02D65922F928"
    ''' <summary>
    ''' Because each value is a Const, it is a constant expression and can be written directly as
    ''' the argument of a Guid attribute, where VB accepts no computed value.
    ''' </summary>
    Friend Const INSMouseCBGUID = "2C689187-87F3-4174-A54C-AA1B43E4DFB2"
    Friend Const INSMouseFormGUID = "609B8EE6-63F4-406E-AACF-467CA2AB9729"
    ''' <summary>
    ''' INSPlottableGUID and INSPlottableSettingsGUID are two unrelated values; the Settings suffix
    ''' marks a separate item, not a variant of the first id.
    ''' </summary>
    Friend Const INSPlottableGUID = "8C33ED19-40FD-4E55-8976-9B86B7415942"
    ''' <summary>
    ''' Friend limits these names to this assembly, so a component built in another assembly cannot
    ''' refer to INSPlottableSettingsGUID by name and would need the literal itself.
    ''' </summary>
    Friend Const INSPlottableSettingsGUID = "0F58BFC7-7964-487B-8FB9-8A05A704945E"
    ''' <summary>
    ''' INSStopsGUID and INSStopInfoGUID are interface ids, and TypeStopInfo_GUID further down is a
    ''' structure id with yet another value. The three names look alike, but none may replace
    ''' another.
    ''' </summary>
    Friend Const INSStopsGUID = "FACF8ACA-6460-4E51-BF1C-8390F7368551"
    ''' <summary>
    ''' Hex digits run only from 0 to 9 and A to F. A letter such as O or G typed into one of these
    ''' values makes the whole string unparseable as a Guid.
    ''' </summary>
    Friend Const INSStopInfoGUID = "E0E7F954-D4D9-4B44-AAEF-3C9F39061A23"
    Friend Const INSStrategyBlockGUID = "33FF7FDB-272E-4554-A0B3-97BA03ABD427"
    ''' <summary>
    ''' INSVoteLineGUID and INSVotingSignalsGUID are separate from the voting enum ids later on,
    ''' enuVotingStrategy_GUID and enuGroupVotingMethod_GUID, which have their own values.
    ''' </summary>
    Friend Const INSVoteLineGUID = "B3C360E6-A3B2-438E-963E-755CEBE81F91"
    ''' <summary>
    ''' Two ids that differ in a single hex digit are still different Guids. There are no near
    ''' matches, so a one-character typo gives a valid but unrelated id that compiles and parses
    ''' without complaint.
    ''' </summary>
    Friend Const INSVotingSignalsGUID = "4C19F9DB-E0EA-4301-9EC7-63D7299667FE"
    'Communications Trading Modules
    Friend Const IOTDataNotifyGUID = "BEEF0730-137C-4A2F-A9AE-0305D8E4817F"
    ''' <summary>
    ''' Every id in this module must be unique. If two types were registered under one GUID, the
    ''' later registration would overwrite the earlier one's entry.
    ''' </summary>
    Friend Const IOTDataNotifyTicksGUID = "E4A60B46-BD97-48E9-BF10-119EE8AADB19"
    ''' <summary>
    ''' IOTRTDataGUID is the interface that the note above enuAccountValues_GUID names as its user;
    ''' the enum id and this interface id are still independent values.
    ''' </summary>
    Friend Const IOTRTDataGUID = "7F165AEB-F976-4C85-9F14-EC9B8E90B516"
    ''' <summary>
    ''' IOTSystemGUID and IOTSystemPlotGUID in the grapher group are distinct ids; the Plot name is
    ''' not a sub-id of this one.
    ''' </summary>
    Friend Const IOTSystemGUID = "DDAE10A9-8D94-40E5-9A5E-C586E91B733A"
    ''' <summary>
    ''' A module's members are shared, so IOTTestingGUID can be read as modGUIDs.IOTTestingGUID or,
    ''' where the module's namespace is in scope, by its bare name. Both reach the same constant.
    ''' </summary>
    Friend Const IOTTestingGUID = "1445217D-6FFD-4EC9-A5E6-422F9D0664ED"
    ''' <summary>
    ''' IOTVBAScriptNotifyGUID, enumVBAScriptType_GUID and enuVBACompileProject_GUID all carry VBA
    ''' in their names but are three separate values, one for an interface and two for enums.
    ''' </summary>
    Friend Const IOTVBAScriptNotifyGUID = "D4C958EA-D3D7-481B-A267-67D124BE3AD9"
    'Equity trading modules
    Friend Const INSCalculationsGUID = "2FA31E8C-DEC6-4D11-A63B-19CA301E7D0A"
    ''' <summary>
    ''' The equity group mixes INS and IOT prefixes. The prefix is part of the constant name only
    ''' and has no effect on the value.
    ''' </summary>
    Friend Const IOTCOTCommodityDataGUID = "D30E665C-69B8-4B5B-B450-AE80EFBD3C6B"
    Friend Const IOTSeasonalityDataGUID = "1665B88C-69A2-4718-BB0A-74837518D725"
    Friend Const IOTDPGUID = "8FE01456-A0D8-4B23-8BA7-9F88F2FE9D66"
    ''' <summary>
    ''' The group banners are plain comments that the compiler ignores, so moving a line such as
    ''' INSTradePeriodPCGUID into another group changes neither its value nor its visibility.
    ''' </summary>
    Friend Const INSTradePeriodPCGUID = "57B946ED-DBDD-446E-AC95-CE55822690E3"
    '=================================================================
    '=================================================================
    'VTGrapher
    '=================================================================
    '=================================================================
    Friend Const IOTGraphGUID = "72CB6E29-3E37-40F3-A544-3481F4E48C6F"
    ''' <summary>
    ''' IOTGraphGUID, IOTGraphManagerGUID and IOTGraphNotify_GUID in the data manager list are three
    ''' different values, even though their names form one family.
    ''' </summary>
    Friend Const IOTGraphManagerGUID = "0D938FE4-CC25-4B49-BDBD-EA023EB76DFE"
    Friend Const IOTPictureGUID = "A115FA4F-7660-4B2C-8E6F-90DCC159FBBC"
    Friend Const IOTSystemPlotGUID = "29BECBC2-2471-4583-99C0-E42AB5FD07B6"
    ''' <summary>
    ''' The Ex interface has its own id, separate from the plain IOTSystemPlot id. A published COM
    ''' interface keeps its id for its exact member layout, so an extended layout needs a new id
    ''' rather than a reused one.
    ''' </summary>
    Friend Const IOTSystemPlotExGUID = "0814A2DA-9BED-4CB7-B0C3-9144E20551AA"
    ''' <summary>
    ''' IOTSignalsGUID is an interface id. enuSignals_GUID in the enum section is an unrelated value
    ''' for an enum with a similar name.
    ''' </summary>
    Friend Const IOTSignalsGUID = "C8F01D55-9D4C-4A38-A7B9-8EA3D9E398C8"
    ''' <summary>
    ''' As with the plot interface above, the Ex signals interface keeps an id distinct from
    ''' IOTSignalsGUID, so both layouts can be registered side by side.
    ''' </summary>
    Friend Const IOTSignalsExGUID = "63CA0CC5-6C3E-4535-96D2-8FF5E8886B5C"
    '=================================================================
    '=================================================================
    'datamanager and datasource interface id's
    '=================================================================
    '=================================================================
    Friend Const IOTDPMgrGUID = "B69ED5E9-0690-45C4-B693-A0FCAF5FDC09"
    ''' <summary>
    ''' INSSymbolGUID is one of several symbol ids, alongside TypeSymbolInfo_GUID, tSymbol_GUID,
    ''' TypeCCSymbol_GUID and enuSymbolClass_GUID. Each one is separate, so the full name has to be
    ''' chosen with care.
    ''' </summary>
    Friend Const INSSymbolGUID = "CF38D60E-AFF8-44B2-8679-3A45865CD91E"
    Friend Const IOTDownloadGUID = "5C1D148D-07C1-4756-892D-7AACEBE2763C"
    ''' <summary>
    ''' IOTProcessGUID, IOTProcessStatusGUID and IOTProcessV2GUID are three separate values, and
    ''' enuProcessRequire_GUID later is a fourth, for an enum.
    ''' </summary>
    Friend Const IOTProcessGUID = "4CB28427-5CAD-4557-B4D5-CA248E905530"
    Friend Const IOTProcessStatusGUID = "2567C61A-C1A9-42F5-AFC2-D0F3BB916214"
    ''' <summary>
    ''' The V2 interface has a new id rather than sharing IOTProcessGUID. Both ids can then stay
    ''' registered together, and callers built against the first layout still resolve.
    ''' </summary>
    Friend Const IOTProcessV2GUID = "8B44977D-B5DB-491D-8969-B462E207CB7F"
    ''' <summary>
    ''' This V2 id is likewise separate from any earlier real-time interface id, for the same
    ''' side-by-side reason.
    ''' </summary>
    Friend Const IOTRealTimeV2GUID = "E71E8B5F-94A1-4D30-B37C-449C6332CAF8"
    ''' <summary>
    ''' IOTRealTimeClientGUID is separate from IOTRealTimeV2GUID above; the client id is not the V2
    ''' id with a suffix.
    ''' </summary>
    Friend Const IOTRealTimeClientGUID = "1087CABD-ECCB-4620-B59D-807C128D3A36"
    Friend Const INSTransformGUID = "DDAC5DBB-4E47-47B6-ADB4-73994B199D82"
    ''' <summary>
    ''' INSTimeZoneMgrGUID and INSTimeZoneGUID are distinct interface ids, and enuNSTimeZone_GUID in
    ''' the old RTDS enum group is a third value, for an enum.
    ''' </summary>
    Friend Const INSTimeZoneMgrGUID = "71B75BC1-7ABC-4880-A009-69462FDE26B6"
    Friend Const INSTimeZoneGUID = "882F3F8F-CD0B-4A9C-A846-FC7C4B6C81F7"
    '=================================================================
    '=================================================================
    Friend Const INSChartGUID = "84049DA3-F455-4EBC-AFE0-E8D496DB93DC"
    ''' <summary>
    ''' INSChartMenuEventsGUID and INSChartGUID are separate values for separately registered items,
    ''' even though one name extends the other.
    ''' </summary>
    Friend Const INSChartMenuEventsGUID = "244E2A94-2A4A-4F56-8B4B-5D1583A4B340"
    ''' <summary>
    ''' enuChartRightClickGUID is an enum id placed among interface ids and spelled without the
    ''' underscore that later enum names use. Its position has no effect, but use sites must spell
    ''' the name exactly as it stands.
    ''' </summary>
    Friend Const enuChartRightClickGUID = "C989D5BC-60D0-4B16-AF68-D68C7418D5E9"
    '=====================================================================
    '=====================================================================
    'Data Manager Interfaces
    '=====================================================================
    '=====================================================================
    'classes
    Friend Const IAccount_GUID = "5C492809-F395-4861-BE36-E44D347D9A80"
    ''' <summary>
    ''' The account ids come as a set: IAccount_GUID, IAccountCollection_GUID and
    ''' IAccountEventsNotify_GUID. Orders, positions and brokers follow the same pattern of item,
    ''' collection and events notify, with three separate values each.
    ''' </summary>
    Friend Const IAccountCollection_GUID = "DFAF2D72-7833-4C16-9017-CF84C8F2D132"
    Friend Const IAccountEventsNotify_GUID = "307C474D-7EF2-4ED6-AF0F-6A57811F39CA"
    ''' <summary>
    ''' IAlert_GUID, IAlertManager_GUID and IAlertNotify_GUID are interface ids. enuAlertStatus_GUID
    ''' and enuAlertType_GUID in the data manager enums are separate enum ids.
    ''' </summary>
    Friend Const IAlert_GUID = "0584F5AA-C2BC-46DF-9A84-B6CC90D027FA"
    Friend Const IAlertManager_GUID = "7F3B0764-62AF-4CE6-B290-3B4CBE169C9E"
    Friend Const IAlertNotify_GUID = "29E85874-94D1-4839-A351-4C1A6D819033"
    ''' <summary>
    ''' IAnalyze_GUID and IAnalyzeManager_GUID differ from IOTAnalyzeNotify_GUID below and from
    ''' INSAnalyzeNotifyGUID in the conditional trading group. Those two analyze-notify names are
    ''' near twins but hold different values.
    ''' </summary>
    Friend Const IAnalyze_GUID = "855AB29B-9F5C-41D3-8756-319FCE5DC271"
    Friend Const IAnalyzeManager_GUID = "DC56B160-2AEB-4C4A-801F-5949F6942E8F"
    ''' <summary>
    ''' IBrokerClient_GUID, IBrokerClientCollection_GUID and IBrokerManager_GUID are interface ids.
    ''' The broker enum ids enuBrokerService_GUID and enuBrokerHistory_GUID are separate values.
    ''' </summary>
    Friend Const IBrokerClient_GUID = "EED16642-8E27-4B2B-B4A8-013D80F62D61"
    Friend Const IBrokerClientCollection_GUID = "2926B833-6501-40FF-A553-A895D5C63211"
    Friend Const IBrokerEventsNotify_GUID = "AD1D0113-8EC7-4FCC-B1EB-7270C214EAF1"
    Friend Const IBrokerManager_GUID = "26B3F95E-A7FF-4611-B44D-8D066E0B77F6"
    Friend Const IDataManager_GUID = "1C860B0F-DBFD-4878-935A-ED082766785B"
    Friend Const IGameControl_GUID = "72CCE91E-31FC-47D1-91C6-6EEEEBC40EB1"

    ''' <summary>
    ''' The blank lines in this list have no effect. The constants can appear in any order or
    ''' grouping without any change to their values.
    ''' </summary>
    Friend Const ILabControl_GUID = "4E7A03B1-4309-4B30-B6AE-A39206B5826E"
    ''' <summary>
    ''' IMoneyZoneModuleBase_GUID is an interface id. enuMoneyZoneUnit_GUID and
    ''' enuMoneyZoneHistorical_GUID later are separate enum ids.
    ''' </summary>
    Friend Const IMoneyZoneModuleBase_GUID = "E7F75256-C4DE-4760-8223-5F5E0F7B6D1B"
    Friend Const INSCollection_GUID = "4857DBE6-AF33-4430-9539-FCF8BD1BF890"
    Friend Const INSGenericCallback_GUID = "7E29FF1B-B885-4786-8C96-F90F00930F07"
    ''' <summary>
    ''' IOrder_GUID and IOrderSupport_GUID are different interface ids. TypeOrderDetails_GUID,
    ''' TypeOrderRec_GUID and TypePlaceOrderDetails_GUID are three more values, for structures with
    ''' order-related names.
    ''' </summary>
    Friend Const IOrder_GUID = "6C8265A0-95E0-4CF6-BC8C-BE2D1732374C"
    Friend Const IOrderSupport_GUID = "B0C070B1-7378-4DB4-BCAB-29AA12C6C520"

    Friend Const IOrderCollection_GUID = "4A3E7B89-0129-4382-92B2-38023CE7C6F2"
    Friend Const IOrderEventsNotify_GUID = "972FC0C6-9561-45F1-9F16-A704D4EB6829"
    ''' <summary>
    ''' IOrderHistoryList_GUID and IPositionHistoryList_GUID are parallel names with separate
    ''' values. IPositionHistCollection_GUID in the option group is a third, unrelated id.
    ''' </summary>
    Friend Const IOrderHistoryList_GUID = "DE174A31-A101-4DF2-A4C0-D77602C18097"
    ''' <summary>
    ''' The longer names here differ from shorter ones only by a suffix. Picking
    ''' IOrderNotification_GUID in place of IOrderNotificationEventsNotify_GUID still compiles,
    ''' because both are String constants, but it yields the wrong id.
    ''' </summary>
    Friend Const IOrderNotification_GUID = "126E027A-A03C-43A0-A834-3418A9CD054B"
    Friend Const IOrderNotificationCollection_GUID = "71CD5C29-4D60-44B1-A00F-549D83AD1F43"
    Friend Const IOrderNotificationEventsNotify_GUID = "CBA38797-CCF2-4C7D-8665-A7A569B3115D"
    Friend Const IOTAnalyzeNotify_GUID = "33368B06-4A31-4A9E-98B9-4A9BFCB656E2"
    Friend Const IOTGraphNotify_GUID = "FA2A8267-B150-4028-B498-6409BFA0DC24"
    Friend Const IOTSignalWatch_GUID = "EBA7FB58-4DEA-465A-ADC2-D8582F31913A"
    ''' <summary>
    ''' IOTUIDataServer_GUID and IDataServer_GUID further down are two separate data server ids.
    ''' </summary>
    Friend Const IOTUIDataServer_GUID = "CE43BEFE-EBE0-4C87-8202-6F5611255E31"

    Friend Const IOTUtility_GUID = "002A6B53-74EE-4A2C-B263-D33B1B947409"
    Friend Const IPosition_GUID = "9942F6EB-251C-4E9C-83A3-9F3BBEF19610"
    Friend Const IPositionCollection_GUID = "CFDD65F0-ABB3-440A-95DA-FF9A5C060AF0"
    Friend Const IPositionEventsNotify_GUID = "986FD5E8-B5B2-4433-9E87-79388B9CCC0D"
    Friend Const IPositionHistoryList_GUID = "E538143D-BE7F-4AEE-984B-5000711FD392"
    ''' <summary>
    ''' IQuoteEventsNotify_GUID and IQuoteManager_GUID are interface ids. TypeQuote_GUID,
    ''' TypeTSQuote_GUID, TypeLevel2Quote_GUID and TypeQuoteInfo_GUID are separate structure ids.
    ''' </summary>
    Friend Const IQuoteEventsNotify_GUID = "960BBB40-4500-4BFC-BE37-87841B5DB7B6"
    ''' <summary>
    ''' ITradePlanEventsNotify_GUID sits among the quote entries rather than with the trade plan
    ''' ids. Its value does not depend on where it is listed.
    ''' </summary>
    Friend Const ITradePlanEventsNotify_GUID = "07FE8E25-594A-4127-ABDB-5C75B3C9982B"
    Friend Const IQuoteManager_GUID = "42912698-EC81-4808-97F6-5FE8E9C493C6"
    Friend Const IRoute_GUID = "8C486B34-424F-42A3-8D11-B07D442A15A5"
    Friend Const IRouteCollection_GUID = "56E10CF1-E16C-4D71-8480-0689203EC6CD"
    ''' <summary>
    ''' IFulcrum_GUID, IFulcrumManager_GUID and IFulcrumNotify_GUID are interface ids. The four
    ''' enuFulcrum enum ids, enuFulcrumProp_GUID and TypeTradePlanStateFulcrum_GUID each carry a
    ''' different value.
    ''' </summary>
    Friend Const IFulcrum_GUID = "230ABA61-4335-4D1C-925C-2D061F379E11"
    Friend Const IFulcrumManager_GUID = "DCF13B5F-C22E-46B8-A0E2-7F968A0FBB19"
    Friend Const IFulcrumNotify_GUID = "F628A5C6-BF08-47BE-AE14-049A93D641A9"
    Friend Const IRTManagerEvents_GUID = "33C2DD26-8B51-4EB2-87CF-D245460409AA"
    ''' <summary>
    ''' ISeasonalityModuleBase_GUID is separate from IOTSeasonalityDataGUID in the equity group,
    ''' though both names carry Seasonality.
    ''' </summary>
    Friend Const ISeasonalityModuleBase_GUID = "FF4261AF-B53F-4A4D-B645-4CD36EB6ABE5"

    ''' <summary>
    ''' ITradeCondition_GUID is an interface id, while enuConditionType_GUID and
    ''' enuFulcrumTradeCondition_GUID are enum ids. All three differ.
    ''' </summary>
    Friend Const ITradeCondition_GUID = "91D47644-0D32-4415-BCA7-CE5395E74444"
    ''' <summary>
    ''' ITradePlan_GUID, ITradePlanTemplate_GUID and ITradePlanManager_GUID are three distinct
    ''' interface ids. enuTemplateTarget_GUID in the data manager enums has no link by value to the
    ''' template id.
    ''' </summary>
    Friend Const ITradePlan_GUID = "94371B23-9843-4FD4-9DBD-DDB7539279AD"
    Friend Const ITradePlanTemplate_GUID = "ABB88951-980E-4ED5-91E2-3C5396F081DB"
    Friend Const ITradePlanManager_GUID = "26336D95-5C0A-46AA-B063-32A3F4E57676"
    'Enums
    Friend Const enuInvestmentMethod_GUID = "BF86DBED-3BD4-471f-ABC8-A9E3E3A30399"
    'classes
    Friend Const ITradePlanOrder_GUID = "1FE24F33-1131-4B16-93E5-B335C7ABC570"
    ''' <summary>
    ''' ITradePlanState_GUID is an interface id, while TypeTradePlanState_GUID and its Order,
    ''' Virtual and Fulcrum variants are structure ids. The interface and the type with the same
    ''' stem have different values.
    ''' </summary>
    Friend Const ITradePlanState_GUID = "9B745AC0-783D-4E1A-A030-AA18C5FEBBD6"
    Friend Const ITradeStep_GUID = "9CE73B83-B5F6-4D5A-A57B-16E38CD454AC"
    '=================================================================
    Friend Const INSBrokerage_GUID = "72A7021C-AEE8-4498-A79F-1B77E3533892"
    Friend Const IWindowInfo_GUID = "245F8226-F9B3-4677-8DD4-6AA57CC9C091"

    ''' <summary>
    ''' IProfitData_GUID and TypeProfitBaseFields_GUID are separate ids, one for an interface and
    ''' one for a structure.
    ''' </summary>
    Friend Const IProfitData_GUID = "73952ED0-63E7-4742-83A4-BDFB4DEC7618"
    '=================================================================
    Friend Const ICommandProcessor_GUID = "64190135-9D12-409B-93E2-2AF08576CCBD"
    ''' <summary>
    ''' IOTListBoxOwnerDrawn_GUID is an interface id. enuOwnerDrawn_GUID among the calculation
    ''' properties is an enum id with a different value.
    ''' </summary>
    Friend Const IOTListBoxOwnerDrawn_GUID = "1B03509E-9E15-4BC4-9BB8-B76B7BEA17DE"
    ''' <summary>
    ''' INSINIGUID is spelled without the underscore its neighbours use. VB matches names without
    ''' regard to case, but not across a missing underscore, so it must be written exactly this way.
    ''' </summary>
    Friend Const INSINIGUID = "8287669E-2068-4CD8-B98D-E3B970ADAAAA"
    Friend Const IVTUserInterface_GUID = "FFBD0CFA-058F-4ECA-B0C6-D12F8F18BF9C"
    ''' <summary>
    ''' IWorld_GUID and IWorldManager_GUID at the end of the module are two separate ids.
    ''' </summary>
    Friend Const IWorld_GUID = "E682E38B-D55A-471E-A247-AD19CF1D0CA3"
    Friend Const IOmniScans_GUID = "B0B8B004-89D9-4B2B-980E-0DFE0EBBFDE3"
    Friend Const IDataServer_GUID = "AA3E4F15-6DEA-4D49-8530-2206C653BC6E"
    '=====================================================================
    '=====================================================================
    'VoyagerTraderUI_M Interfaces
    '=====================================================================
    '=====================================================================
    Friend Const IVTMDIMainUI_GUID = "1EFA449B-5C8B-46B0-B526-9346AFE14D73"
    ''' <summary>
    ''' IVTMDIMainUI_GUID and IVTMDIMainUIPopup_GUID belong to one group and IVTMDIMain_GUID to
    ''' another. The three names overlap, but their values do not.
    ''' </summary>
    Friend Const IVTMDIMainUIPopup_GUID = "C2A50762-61AE-4CDA-8FA2-FB5AC6B49B6C"
    '=====================================================================
    '=====================================================================
    'VoyagerTraderUI Interfaces
    '=====================================================================
    '=====================================================================
    Friend Const IVTMDIMain_GUID = "4768C414-06D1-4AE3-B027-E1A82D1DB3B7"
    Friend Const IVTEXE_GUID = "8FA5BD6D-C879-4F97-BC3D-488C87272094"
    Friend Const IVTLaunch_GUID = "D60C565D-B44C-4AB6-BCA8-4F9C3C05F135"
    Friend Const IVTWalkForward_GUID = "E4EADC6E-6EB4-4727-997F-CDE078DCF482"
    '=====================================================================
    '=====================================================================
    'Option Interfaces
    '=====================================================================
    '=====================================================================
    'Classes
    Friend Const IOptionContract_GUID = "23255E8F-95D6-47D8-9C65-7EF545048850"
    ''' <summary>
    ''' IOptionable_GUID and IOptionsManager_GUID differ from IOptionContract_GUID.
    ''' enuOptionType_GUID, enuOptionsClass_GUID and enuOptionTargetType_GUID are separate enum ids.
    ''' </summary>
    Friend Const IOptionable_GUID = "E33E1A98-2B18-4600-BD83-404C2770F75E"
    Friend Const IOptionsManager_GUID = "A7996788-C8BE-4865-8C0D-2C060ED1D300"

    ''' <summary>
    ''' IPositionManager_GUID differs from IPosition_GUID and from the class ids under the later
    ''' Position Manager IDs banner, even though it sits in the option group.
    ''' </summary>
    Friend Const IPositionHistCollection_GUID = "35E55216-D604-44BE-8D42-4142017774DA"
    Friend Const IPositionManager_GUID = "234EA80C-FC45-45B0-A95C-232D23A18F1E"
    'Types
    Friend Const IOptionFinderSettings_GUID = "18B57BFA-FA23-47b0-A956-0226321AB78C"
    Friend Const IOptionSearchSettings_GUID = "1DA1001B-5FFA-4c42-84B3-F859EED16AF1"
    ''' <summary>
    ''' IOptionSearchEquivalency_GUID has lowercase letters in its third group, as
    ''' IOptionSearchSettings_GUID does. A plain text search for either value has to allow for both
    ''' cases.
    ''' </summary>
    Friend Const IOptionSearchEquivalency_GUID = "BE47304B-4333-4aea-8C36-74AFE25664C2"
    ''' <summary>
    ''' IOptionSearchDistance_GUID is one of the two interfaces that the note above
    ''' enuModelingDataUpdate_GUID cites as users. That link is by use only, not by value.
    ''' </summary>
    Friend Const IOptionSearchDistance_GUID = "572A1D3C-E08A-4018-8D04-7675B6911C1E"

    '=================================================================
    '=================================================================
    'OmniDataDownload Interfaces
    '=================================================================
    '=================================================================
    Friend Const IOmniDataDownload_GUID = "CF6AA108-816E-4F1D-9D48-66E2714A3B80"
    ''' <summary>
    ''' IOmniDataBatchDownload_GUID differs from IOmniDataDownload_GUID and from IOTDownloadGUID in
    ''' the data source group.
    ''' </summary>
    Friend Const IOmniDataBatchDownload_GUID = "E497B0D9-FB0F-45BE-AD65-1ED18196E3A6"

    '=====================================================================
    '=====================================================================
    'EasySetup Interfaces
    '=====================================================================
    '=====================================================================
    'Classes
    Friend Const IEasySetup_GUID = "F525BA5E-DE29-4B4A-AED4-F09C32FABFD1"
    ''' <summary>
    ''' IEasySetupColumn_GUID and IEasySetupManager_GUID are distinct from IEasySetup_GUID. Any
    ''' further EasySetup item needs another distinct value.
    ''' </summary>
    Friend Const IEasySetupColumn_GUID = "633836B8-7B4A-4E99-9BA6-C585E680ED8F"
    Friend Const IEasySetupManager_GUID = "9D26B503-7EEC-4D32-8F45-C6B7A8928B73"
    '=====================================================================
    '=====================================================================
    'period object for optimized period class
    Friend Const IPeriod_GUID = "567F34B1-E3BE-44b8-8983-3A34936D8DF2"
    '=====================================================================
    '=====================================================================
    'svtfavordefault management
    '=====================================================================
    '=====================================================================
    Friend Const CSFDataClassID = "BE1EC95F-523E-4FF6-BDB9-D386F3A5D229"
    ''' <summary>
    ''' CSFDataInterfaceID pairs with CSFDataClassID by name only; nothing in the module links the
    ''' two values. Because VB ignores case, a reference spelled CSFDataInterfaceId reaches this
    ''' same constant.
    ''' </summary>
    Friend Const CSFDataInterfaceID = "6DC36264-BC00-40B7-9F5E-6960F584D0BA"

    '=================================================================
    '=================================================================
    '== start enum id's
    '=================================================================
    '=================================================================
    'used in iotrtdata
    Friend Const enuAccountValues_GUID = "1F36F172-B15E-4C66-A026-E3C334464136"
    ''' <summary>
    ''' enuBarPos_GUID and TypeBarInfo_GUID both concern bars, but one is an enum id and the other a
    ''' structure id, with different values.
    ''' </summary>
    Friend Const enuBarPos_GUID = "E9BF1618-0CE9-4A8E-BAA8-F3A177E91CEA" 'Now in psrtcommon
    ''' <summary>
    ''' enuBrokerService_GUID differs from enuService_GUID in the old RTDS group. The Broker prefix
    ''' gives a different name and a different value.
    ''' </summary>
    Friend Const enuBrokerService_GUID = "7FEC6BAB-FD69-4487-8580-A4D7C08819A0"
    Friend Const enuBasketType_GUID = "7F83E597-504B-43C5-BC4F-B60CB8C8C3F5"
    Friend Const enuBoxStyle_GUID = "AF31E5E9-2308-453D-8FFC-F1545F005B2E"
    ''' <summary>
    ''' enuCalculationMethod_GUID, enuCalculationType_GUID and enuDPCalculationType_GUID are three
    ''' enum ids. INSCalculationsGUID is an interface id, again separate from all three.
    ''' </summary>
    Friend Const enuCalculationMethod_GUID = "065B0372-E0C4-44CD-ABC4-53353A919E08"
    Friend Const enuBrokerHistory_GUID = "9F94837A-DBC5-4EDF-8DAE-7B68BD3CB50D"


    Friend Const enuCalculationType_GUID = "3C284DC9-6D05-4513-96DF-F40247072E68"
    'used in the system objects and plots
    Friend Const enuChartColorScheme_GUID = "825535DA-45EB-40C5-BA3A-7C4A55051A89" 'in candle modules
    ''' <summary>
    ''' enuChartField_GUID, enuFieldType_GUID and enuField_GUID are three separate field enum ids;
    ''' the shared word Field does not mean a shared value.
    ''' </summary>
    Friend Const enuChartField_GUID = "C120FB13-A1DC-466B-B1D1-C169F8F7DFC1" 'in candle modules
    'used in collections
    'dependent on iniconstants
    Friend Const enuDataChangedType_GUID = "33A73A0A-3B78-41F8-9523-2EE2FBEE3552"
    Friend Const enuDPCalculationType_GUID = "F1BBF97F-C325-419A-850E-A49B3A84408A" 'in candle modules
    'Constant out of IOTErrorHandler
    'used in the error log
    Friend Const enuErrorCode_GUID = "257644E9-0771-4E9E-906C-D0BDADBB5499" 'in sharedDataTypes
    'this is the fields that can be accessed in the data array
    Friend Const enuFieldType_GUID = "34B49C40-EC39-4DE6-A80A-30AC5D699011" 'in shared data types
    ''' <summary>
    ''' enuGraphProp_GUID and enuGraphType_GUID are apart from enuChartType_GUID and
    ''' enuPlotType_GUID. Each enum has its own id even where the names look close.
    ''' </summary>
    Friend Const enuGraphProp_GUID = "21B1AE44-28D8-48C7-91F0-5B96216EA7FD" 'in candle modules
    Friend Const enuGraphType_GUID = "358A2402-8C28-401E-96E7-91984D047640" 'in iniconstants

    'Use in common parameter ID so that modules can be connected to each other.
    '=====================================================================
    '=====================================================================
    'shared data type enums
    '=====================================================================
    '=====================================================================

    Friend Const enuAITrain_GUID = "0FA4F4DF-2B97-4AAF-A0B8-92C88B7E6E8B"
    Friend Const enuChartType_GUID = "2495CEF5-4C21-4355-A893-AFA5D4E3055C"
    ''' <summary>
    ''' enuDirection_GUID is one of five direction enum ids, with enuPatternDirection_GUID,
    ''' enuOffsetDirection_GUID, enuOptionFinderDirection_GUID and ScrollDirection_GUID. All five
    ''' values differ.
    ''' </summary>
    Friend Const enuDirection_GUID = "2CE035A1-5E80-438E-A210-A2B5E2BBEFE4"
    Friend Const enuDPConfirmation_GUID = "AD41D70B-814E-4AC6-B89E-04E21589BB99"
    Friend Const enuField_GUID = "56329E9E-DCF6-4932-A1F7-D41F58EF575E"
    Friend Const enuFillStyle_GUID = "68F03E18-4D17-4103-A11B-CBC9184673F9"
    Friend Const enuKeyMasks_GUID = "503AA081-7377-4F77-A888-8BB24AB5113E"
    ''' <summary>
    ''' enuLineStyle_GUID, enuLineFlags_GUID and enuTrendlineLineProp_GUID name different enums,
    ''' each with its own value.
    ''' </summary>
    Friend Const enuLineStyle_GUID = "6789C5AF-6D27-4C0C-A558-2BC21FE5E365"


    '=====================================================================
    '=====================================================================
    'processing routine enums.
    '=====================================================================
    '=====================================================================
    'must be in all calculation objects
    Friend Const enuIndicatorType_GUID = "B10748A3-BC96-4521-8738-7CCB940BAA8C"
    Friend Const enuLineFlags_GUID = "3A8E1762-110C-4407-885B-BA4090E6E191"

    ''' <summary>
    ''' The names from here use the prefix enum rather than enu. The two prefixes form different
    ''' identifiers, so enuRunType_GUID would not resolve to enumRunType_GUID.
    ''' </summary>
    Friend Const enumAcceptableSignals_GUID = "24C298FB-856A-422B-9810-1EF844B55891"
    Friend Const enumCalculationArrayType_GUID = "93951388-E2E7-49F1-B6E9-AFEEB7B6E09D"
    ''' <summary>
    ''' enumNotifyPriority_GUID, enuPriority_GUID and enuSymbolTestPriority_GUID are three distinct
    ''' priority enum ids.
    ''' </summary>
    Friend Const enumNotifyPriority_GUID = "50382089-C34D-421F-956F-B0AAD5A12684"
    Friend Const enumRunType_GUID = "8593B017-4BC2-40A4-BFC6-1570B6BD3155"
    '=====================================================================
    '=====================================================================
    'Mouse Calclulations that don't come from windows api('s)
    Friend Const enuMode_GUID = "7810AD09-5D6B-4580-ABC5-3A7187AC8F9B"
    ''' <summary>
    ''' enuMouseButtons_GUID and enuMode_GUID are enum ids, while INSMouseGUID and its two
    ''' neighbours are interface ids. They share no values.
    ''' </summary>
    Friend Const enuMouseButtons_GUID = "C789D2D3-8EB2-433D-B768-28672D8E2508"
    '=====================================================================
    '=====================================================================
    '=====================================================================
    '=====================================================================
    'Neural Net Enums Only!
    '=====================================================================
    '=====================================================================
    '=====================================================================
    '=====================================================================
    'there is no connection between the ShutDownMethod Enum
    'and the Neural Net Shutdown Method Enum(s)
    Friend Const enumShutdownMethod_GUID = "8E926723-CA2F-4375-8ABC-AABC921E580D"
    '=====================================================================
    '=====================================================================
    'SystemCore

    Friend Const enuNeuralNetworkPass_GUID = "B23BE212-C9F1-4C85-9C75-0CD82C32276F"
    '=====================================================================
    '=====================================================================
    'Enums from IIniConstants.
    '=====================================================================
    '=====================================================================

    Friend Const enuAnalyzedStrategies_GUID = "20F29C33-F058-4929-B7E2-AE7EA620FB72"
    ''' <summary>
    ''' enuOrderModification_GUID and enuOrderTransactions_GUID differ from enuTransactionType_GUID
    ''' and from the order enums in the data manager group.
    ''' </summary>
    Friend Const enuOrderModification_GUID = "B4C12F20-9329-4254-A62C-00EA3EBE8875"
    Friend Const enuOrderTransactions_GUID = "0522D2FE-CA6E-44D4-9700-FC70AB812A0D"
    Friend Const enuMousePointers_GUID = "545C27A9-CD1E-4F0A-AAB1-0609ABA46AF8"
    Friend Const enumVBAScriptType_GUID = "CAC4C19C-0802-48A9-AE1B-416BDD2ED70D"
    '=====================================================================
    '=====================================================================
    'these are all the enums from the old RTDS
    Friend Const enuNSTimeZone_GUID = "028DB082-C177-404D-A88A-A347FB542680"
    Friend Const enuParamType_GUID = "1821E670-B42A-434D-BBB2-2A3DA905FC17" ' In candle modules
    ''' <summary>
    ''' enuPatternPower_GUID, enuPatternType_GUID and enuPatternDirection_GUID are enum ids.
    ''' TypePatternData_GUID, TypePatternResult_GUID and TypePatterinfo_GUID are structure ids. All
    ''' six values differ.
    ''' </summary>
    Friend Const enuPatternPower_GUID = "E8684811-7FD4-4E68-A0ED-02ACD94F5783"
    ''' <summary>
    ''' enuPCDChartZone_GUID is one of four PCD enum ids, with enuPCDDrawMode_GUID,
    ''' enuPCDPalette_GUID and enuPCDGraphMode_GUID. They are spread across the module but never
    ''' share a value.
    ''' </summary>
    Friend Const enuPCDChartZone_GUID = "382EA997-84B1-43EB-8ABA-65C1BC5634C4"
    ''' <summary>
    ''' enuPeriodicity_GUID is separate from IPeriod_GUID and from the period enum ids
    ''' enuTestPeriodType_GUID and enuSimulationPeriod_GUID.
    ''' </summary>
    Friend Const enuPeriodicity_GUID = "FA70A643-7FCD-44F8-9B89-2345ECD3EFBC"
    ''' <summary>
    ''' enuPlotScale_GUID is an enum id, while tScale_GUID and TypeUserScale_GUID are structure ids
    ''' with their own values.
    ''' </summary>
    Friend Const enuPlotScale_GUID = "791B88BB-5DA0-4FD9-8C14-0B6BF4CA3CCF"
    Friend Const enuPriceScalePosition_GUID = "A894271A-9D7E-4143-848D-907BE207E0F4"
    Friend Const enuPriority_GUID = "3F77E691-76C7-438B-B036-411AB3A7FC47"
    'Used by IQuoteManager
    Friend Const enuReportTypes_GUID = "C82591CD-37F7-43BA-8590-3BCDD0F0F39C"
    Friend Const enuPlaceOrderResult_GUID = "E3544A85-8341-4D2D-9CCC-02F9D8265633"
    Friend Const enuPCDDrawMode_GUID = "D000BFE0-DD12-4238-90A9-4D3711C96772"
    ''' <summary>
    ''' enuPlotType_GUID and enuSystemPlotType_GUID are two separate enum ids. The System prefix
    ''' gives a new name and a new value.
    ''' </summary>
    Friend Const enuPlotType_GUID = "A5BAEA7F-3CED-482F-ADA3-8599E5FC0ECE"
    'in the mainrttickprocess (VTGrapher!).
    Friend Const enuRecalcChart_GUID = "9177C9E6-BAAE-4FE5-A5DE-31311C6024B7"
    ''' <summary>
    ''' enuRTStatistic_GUID differs from TSTATS_GUID and TypeSysStats_GUID, which are structure ids.
    ''' </summary>
    Friend Const enuRTStatistic_GUID = "B77C259B-2B9F-4A8D-A656-BDE4F69983A3"
    Friend Const enuService_GUID = "5092FAFE-05DD-4E59-BFC3-A7B5CD863BED"
    Friend Const enuSignalSign_GUID = "380B98FD-7A60-433A-8310-FC8050909192"
    ''' <summary>
    ''' enuSymbolClass_GUID and enuSystemClass_GUID differ by one word in the name and completely in
    ''' value, so a slip between them compiles but picks the wrong id.
    ''' </summary>
    Friend Const enuSymbolClass_GUID = "FCCAE098-73D8-4699-8EF2-E4058C7CE6A2"
    Friend Const enuSystemClass_GUID = "198420D4-34F7-48C3-862F-C3B2AE5A5AE6"
    'Used in Indicators and scripting.
    Friend Const enuTargetMode_GUID = "06441BDB-1F68-4326-A869-78DF878C7B9E"
    ''' <summary>
    ''' enuTargetMode_GUID and enuTargetMethod_GUID hold separate values, and a slip between Mode
    ''' and Method still compiles.
    ''' </summary>
    Friend Const enuTargetMethod_GUID = "89F6AE52-718C-4BDB-A4C3-D35943C2B463"
    ''' <summary>
    ''' This value also mixes in lowercase hex letters ("439d"). It is equal as a Guid, but not as a
    ''' String, to its uppercase spelling.
    ''' </summary>
    Friend Const enuFLColumnClass_GUID = "DA38B627-E411-439d-9500-AA7596A62612"
    Friend Const enuTradingSession_GUID = "F6D0BF45-C2C2-4AB0-831B-BFC44267FF09"
    Friend Const enuTerm_GUID = "4DA35129-3F52-4AF3-803C-4D6611AA0898"

    ''' <summary>
    ''' enuSystemSignalsMethod_GUID differs from enuSignals_GUID and enuSignalSign_GUID: three
    ''' signal enums, three values.
    ''' </summary>
    Friend Const enuSystemSignalsMethod_GUID = "02D6AB79-C1D3-4A68-8EEA-111A498307C1"
    ''' <summary>
    ''' enuTextAlign_GUID and enuTextFormat_GUID are separate enum ids.
    ''' </summary>
    Friend Const enuTextAlign_GUID = "297EAEE2-34D8-4D85-AD5C-E622A845E5EF"
    Friend Const enuTrackType_GUID = "91BF1B04-2BC3-46FC-9F09-FBCD9586F746"
    Friend Const enuVotingStrategy_GUID = "241CFED4-22DC-4210-B509-45AA532495D0"
    Friend Const enuZOrder_GUID = "5EA00E92-E81C-445D-BF6F-4246D81920D9"

    ''' <summary>
    ''' enuOrderTimeFrame_GUID and enuTimeInForce_GUID are separate enum ids, and neither is derived
    ''' from the other.
    ''' </summary>
    Friend Const enuOrderTimeFrame_GUID = "187FA5E8-2B95-4CAD-B82E-37F4BA77051B"
    Friend Const enuPatternDirection_GUID = "9CCD7873-6E99-44D5-BD21-FD145A9D236B"
    Friend Const enuPatternType_GUID = "BE095A3A-B605-40FF-84A3-74745954350C"
    Friend Const enuPCDPalette_GUID = "099F6167-3830-4981-893C-F81886242752"
    Friend Const enuPCDGraphMode_GUID = "332E22E5-801B-4A7C-A52F-4AC75EA37AA0"
    ''' <summary>
    ''' enuPriceUnit_GUID is one of several unit enum ids, with enuMoneyZoneUnit_GUID,
    ''' enuUnitType_GUID, enuPositionUnit_GUID and enuOffsetUnit_GUID. Each has its own value.
    ''' </summary>
    Friend Const enuPriceUnit_GUID = "1526D85F-06D0-45AC-B758-5F63A940692F"
    Friend Const enuMoneyZoneUnit_GUID = "AD2CDBF0-E5A9-4ECE-AD19-4E290056BF40"
    Friend Const enuMoneyZoneHistorical_GUID = "2322A2E6-7B70-4510-BC00-80827472A717"
    ''' <summary>
    ''' enuRTStartup_GUID and enuRTStatusCode_GUID are separate enum ids despite the shared RT stem.
    ''' </summary>
    Friend Const enuRTStartup_GUID = "5BB4B6CD-9457-4199-8A11-91C9811D515C"
    Friend Const enuSignals_GUID = "773DC1F5-AD68-468D-93B1-06ECE03C4F03"
    ''' <summary>
    ''' enuSymbolType_GUID, enuSymbolSource_GUID and enuSymbolCommand_GUID are separate symbol enum
    ''' ids.
    ''' </summary>
    Friend Const enuSymbolType_GUID = "223B65EC-7235-4E97-969E-28C9EBADA8B3"
    Friend Const enuSystemPlotType_GUID = "8200F6DD-091B-4A2F-9391-053E2A70BB0A"
    Friend Const enuTextFormat_GUID = "7D52524A-93C5-4FB8-AAD1-D2FB6242A8FF"
    Friend Const enuVBACompileProject_GUID = "5D384C21-8066-454B-AADF-7B4ED7B0DDB2"
    '=====================================================================
    '=====================================================================
    'system routine enums


    Friend Const ScrollDirection_GUID = "C3F10BAC-EABF-466D-8607-86E7B6C6A7B0" 'in whatver ive made called charting
    ''' <summary>
    ''' ScrollDirection_GUID and GivenProperty_GUID lack the enu prefix their neighbours carry. The
    ''' names stand as written, and use sites must match them.
    ''' </summary>
    Friend Const enuRTStatusCode_GUID = "933FBCB9-D640-4FDB-8536-556E746ECCC6"
    ''' <summary>
    ''' enuStops_GUID is an enum id, distinct from the INSStopsGUID interface id.
    ''' </summary>
    Friend Const enuStops_GUID = "0C9CBFE2-0A0E-473B-962F-3A2AEAA6D32F" 'associated with rtds.exe
    ''' <summary>
    ''' enuSystemPalette_GUID and enuPCDPalette_GUID are two palette enum ids with different values.
    ''' </summary>
    Friend Const enuSystemPalette_GUID = "63A36ED4-53D7-43D0-A54A-F4BCE0706F56"
    Friend Const enuTestPeriodType_GUID = "2BE806AA-C668-4B17-A9D3-9163EA2C479B"
    Friend Const enuUnitType_GUID = "BF26217A-707F-4E1F-AC80-88BC73C77E73"
    Friend Const GivenProperty_GUID = "0DD91187-5BEE-4AEC-AAF2-AE8D49722444"
    Friend Const enuGlobalCurrencyIndicator_GUID = "960A5423-B111-4F25-A0F4-B1038443C7A3"
    Friend Const enuSimulationPeriod_GUID = "3DB0D6E3-ACA7-4A29-9950-3B0B766192E2"
    Friend Const enuSymbolSource_GUID = "5F143CCF-7324-4C2B-80C5-F3627CB069D5"
    '=====================================================================

    Friend Const enuAllocationMode_GUID = "826D5A9E-E728-4C2E-93B1-72C85299FDAA"
    Friend Const enuPositionUnit_GUID = "277BC1E9-5588-4AA7-8EE2-3C66C907241E"

    ''' <summary>
    ''' enuCommandId_GUID is an enum id, separate from the ICommandProcessor_GUID interface id.
    ''' </summary>
    Friend Const enuCommandId_GUID = "C2B42DED-08D2-4F4C-A6B8-4254BB5309A5"
    ''' <summary>
    ''' enuProfileMode_GUID and enuProfileType_GUID are separate enum ids.
    ''' </summary>
    Friend Const enuProfileMode_GUID = "11A212CC-940D-4240-B8DF-A95704A470FF"
    Friend Const enuProfileType_GUID = "2A5422B7-0E70-4111-A7D6-A8F9B476205A"
    '=====================================================================
    'generic calculation properties

    Friend Const enuEntryCalcOptions_GUID = "503D84D8-C768-4348-BD2B-26D75FF56A70"
    Friend Const enuOwnerDrawn_GUID = "7DED890E-8AEC-47AC-BA67-975D396E5C8A"
    Friend Const enuDrawCommand_GUID = "AA8756EB-4C00-4CF4-83A2-A2146AB86575"
    Friend Const enuScanList_GUID = "1B463070-9D80-4042-9388-EC78CBCDB78D"
    Friend Const enuSymbolCommand_GUID = "9A3BADF4-CE64-482A-B0B5-697CDF8D7BCD"
    Friend Const enuSymbolTestPriority_GUID = "650FA7C6-8535-4762-BB13-6FD0FBE6EEF6"
    '=====================================================================

    Friend Const enuProcessRequire_GUID = "F699AFAC-7E41-4389-B051-B3F2291C29BC"

    '=====================================================================
    '=====================================================================
    'Option Modeling Enums
    '=====================================================================
    '=====================================================================
    'Classes
    Friend Const enuOptionTargetType_GUID = "7F48AF8D-C998-4e7d-AB5F-B1B86F5B8041"
    ''' <summary>
    ''' These option-modeling enum ids contain lowercase hex letters. Any code that matches them as
    ''' strings must use the same spelling or a case-insensitive comparison.
    ''' </summary>
    Friend Const enuOptionFinderDirection_GUID = "A9BEBF80-2B11-4d3f-B80C-09D19B7FA094"
    Friend Const enuOptionSearchObjective_GUID = "B6483BCC-56B8-4ac7-BE28-05849E998244"
    Friend Const enuLegOperator_GUID = "8FDD7AB6-FDF1-438a-B0EC-AC1FA9EBFD07"

    '=====================================================================
    'Port Sim Enums
    '=====================================================================
    'classes
    Friend Const enuReleaseType_GUID = "B83D1E4C-78D2-4818-AC88-6D68B6B7B5EB"
    Friend Const enuLockType_GUID = "11530525-8D02-41FF-9EAF-5BC2A24CCB85"
    'types
    Friend Const enuPortSimCompareField_GUID = "70CF049B-2F47-41EC-80F8-E11328A9D49C"
    ''' <summary>
    ''' This type id and the enum id just above share a base name but are separate registered items.
    ''' They must keep distinct values.
    ''' </summary>
    Friend Const typePortSimCompareField_GUID = "66F38992-A3B6-4FB7-BFEE-09F71A5A5944"
    '=====================================================================
    '=====================================================================
    'data manager enums
    '=====================================================================
    '=====================================================================
    Friend Const enuAccountType_GUID = "5FD7C5C0-91E3-4490-B520-CE4DAD71830C"
    Friend Const enuAlertStatus_GUID = "46B49D6B-16DA-49D7-A2CE-9BA1F57E4277"
    Friend Const enuAlertType_GUID = "45CDA639-6875-45FC-9E04-29EC22DE0185"
    ''' <summary>
    ''' enuAnalysisChangedType_GUID and enuDataChangedType_GUID are separate enum ids for the two
    ''' kinds of change.
    ''' </summary>
    Friend Const enuAnalysisChangedType_GUID = "47F1ADB5-F81F-49D2-A817-5F9B6C2DE704"

    Friend Const enuCheckState_GUID = "04A7623D-DFAB-4493-905F-794FEE1BE90B"
    ''' <summary>
    ''' enuCommissionReference_GUID is an enum id. TypeAccountCommission_GUID and
    ''' TypeTradeCommissions_GUID are structure ids with their own values.
    ''' </summary>
    Friend Const enuCommissionReference_GUID = "0CEA1898-BA72-4712-83F2-64C500915615"
    Friend Const enuBadTicksFilter_GUID = "7675E2E9-5406-4E1D-B3B2-CA6BB61E799A"
    Friend Const enuTemplateTarget_GUID = "05EE1A00-4FD8-461B-9005-CE544CC36EC0"
    'types
    Friend Const enuOptionsClass_GUID = "413244AF-D0E3-499D-A8F7-353584BF4210"
    Friend Const enuConditionType_GUID = "B97E170D-C0EE-4145-B83C-9955BFBB1A3A"
    ''' <summary>
    ''' enuEntryType_GUID differs from enuEntryCalcOptions_GUID and from the CEntryDetails_GUID
    ''' class id.
    ''' </summary>
    Friend Const enuEntryType_GUID = "FF2BC54B-CCEA-457D-BFF6-A8F9DA18081D"
    Friend Const enuMarketSide_GUID = "EBF2032F-EAC6-4833-84B9-E6970ED9128C"
    '=====================================================================
    '=====================================================================
    'Data Manager Fulcrum defs
    '=====================================================================
    '=====================================================================
    Friend Const enuFulcrumArmedRule_GUID = "EE18D23E-C33E-4257-8DEE-073EFE3E0308"
    Friend Const enuFulcrumTradeRule_GUID = "4941F358-6BC2-4832-8D37-04387E9B2185"
    Friend Const enuFulcrumTradeCondition_GUID = "C054F24F-0EE2-4528-80D1-1ABECA99E0D0"
    Friend Const enuFulcrumState_GUID = "04F38469-EFFE-4084-96D8-F99BD76E3FDB"
    '=====================================================================
    '=====================================================================
    'Data Manager Order enums
    '=====================================================================
    '=====================================================================
    Friend Const enuPositionType_GUID = "A2B2CBBC-32B6-4AC5-B655-C6029774534C"
    ''' <summary>
    ''' Each order enum gets its own id, even where the enums are closely related. Reusing one value
    ''' for two enums would make them indistinguishable to COM type lookup.
    ''' </summary>
    Friend Const enuOrderClass_GUID = "70434123-D4FF-497C-8DBE-90611D5C6EEF"
    Friend Const enuOrderAction_GUID = "860C0CAE-7A1A-4BE7-BFB2-7F31F58C9C9B"
    Friend Const enuOrderEvent_GUID = "F569A800-64FA-4377-A230-35E7D2922F0F"
    Friend Const enuOrderType_GUID = "78207DA9-9761-4BFA-88DE-FF2419048893"
    ''' <summary>
    ''' enuOffsetDirection_GUID and enuOffsetUnit_GUID are separate enum ids.
    ''' </summary>
    Friend Const enuOffsetDirection_GUID = "DFFADA15-E323-4FFB-9E56-32372F2E6E6E"
    Friend Const enuOffsetUnit_GUID = "3F2270B2-2B38-431D-A841-F857BB767AE3"

    '=====================================================================
    '=====================================================================
    'Data Manager Position enums
    '=====================================================================
    '=====================================================================
    Friend Const enuTradeType_GUID = "38B15A66-8D39-41DD-A92E-6E904152958F"
    '=====================================================================
    '=====================================================================
    'Data Manager Constants enums
    '=====================================================================
    '=====================================================================
    Friend Const enuSDKCollectionType_GUID = "44EE2D88-C46F-45AF-B9A2-BBDAD8F774BC"
    Friend Const enuTaxType_GUID = "CB84D79A-A9D9-4725-8B9B-C167625505EA"
    Friend Const enuTimeInForce_GUID = "0354217F-BABD-4CF5-84B6-A3D5A607279E"
    Friend Const enuTransactionType_GUID = "92C6FA17-860A-4542-904F-AB0E180167D6"
    ''' <summary>
    ''' enuTSType_GUID is an enum id and TypeTSQuote_GUID a structure id. They share the TS stem but
    ''' not a value.
    ''' </summary>
    Friend Const enuTSType_GUID = "ECF2022D-6216-49FF-8561-D6EF2013872B"
    '=====================================================================
    '=====================================================================
    'Data Manager Validation enums
    '=====================================================================
    '=====================================================================
    Friend Const enuValidationError_GUID = "4E614644-2169-4ADE-A39C-7B4F0CF5B2A3"
    '=====================================================================
    '=====================================================================
    'Data Manager Collection enums
    '=====================================================================
    '=====================================================================
    Friend Const enuVirtualType_GUID = "08E2C593-6317-4D3F-8175-F25C0A44153C"
    Friend Const enuVolumeType_GUID = "3AE25B35-5E4B-40DD-BFD6-BCA81B7F493D" 'in ColumnListView_M.
    '=====================================================================
    '=====================================================================
    '=====================================================================
    '=====================================================================
    '== start type id's
    '=====================================================================
    '=====================================================================
    '=====================================================================
    '=====================================================================
    Friend Const TypeAccountTransaction_GUID = "FE2D205C-936F-4148-BBCE-B0EAAF392A22"
    Friend Const TypeAccountCommission_GUID = "73CC69A0-E780-403D-B4FE-E76D184A36EE"

    Friend Const TypeLevel2Quote_GUID = "B473EDF5-C060-4DE6-9ED0-74BB6D9E733C"

    Friend Const TypeOrderDetails_GUID = "A70AA8F7-A2CC-4543-BBE8-C1166C08D1CF"

    ''' <summary>
    ''' TypePositionTransaction_GUID and TypeAccountTransaction_GUID are separate structure ids.
    ''' </summary>
    Friend Const TypePositionTransaction_GUID = "CFEFCAFF-D086-41DF-9647-B09A718D7424"

    Friend Const TypeQuote_GUID = "20B7D1C8-6AE0-4179-9D09-E62F2D0CD8FB"
    Friend Const TypeTradePlanState_GUID = "AC1352B2-38DC-4E08-9ED8-60DAADD46102"
    Friend Const TypeStopInfo_GUID = "E0A2C780-5A23-4683-AE29-1E2F93A5DA1D"
    Friend Const TypeTSQuote_GUID = "A2A87AC5-2231-4648-B33D-EC060FB48B9F"
    ''' <summary>
    ''' TSTATS_GUID and tTrendLine_GUID break the Type prefix pattern around them. tTrendLine_GUID
    ''' is also distinct from the two trendline enum ids in the world objects group.
    ''' </summary>
    Friend Const TSTATS_GUID = "42691357-65FC-43D6-8900-4252BC56A6E5"
    Friend Const tTrendLine_GUID = "694C3650-6C34-4D79-A4AD-B9E26F5016C9"
    Friend Const TypeOrderRec_GUID = "786C0793-F41E-41FF-89E3-56170BB5B99D"
    'in shared data types
    Friend Const TypePatternData_GUID = "153B6FB1-762F-475B-93BA-34B34942A08C"
    Friend Const TypePlotTemplate_GUID = "048B2A0E-6FCC-4737-8061-6CF6E4BEBB34"
    Friend Const TypeSymbolInfo_GUID = "A97BEFDA-EEB5-4E3A-9216-8251F32D588E"
    ''' <summary>
    ''' TypeResult_GUID and TypePatternResult_GUID differ, and TypeHotStrategyFinderResults_GUID and
    ''' TypeHotStrategyFinderRunResults_GUID are two more result structure ids.
    ''' </summary>
    Friend Const TypeResult_GUID = "59A41444-065B-47B1-A8EC-E37FAD93CEC2"
    Friend Const TypePatternResult_GUID = "CF70677C-19B6-47C5-BF6F-6F787A2D7701"
    Friend Const TypeAnalyzeSettings_GUID = "1DB5981B-5502-4693-B15B-27CE171B6AE6"
    ''' <summary>
    ''' The trailing note records where the type is declared. The GUID itself must stay the same
    ''' wherever the type is declared, or earlier registrations of it no longer match.
    ''' </summary>
    Friend Const tSymbol_GUID = "7E3449D6-8BB3-4F33-9672-1CA7605CE16B" 'in the sharedDataTypes
    Friend Const TypeSysStats_GUID = "437D3A14-36EB-45BF-B75F-7AEF613A4A3F"
    Friend Const TypeTradeCommissions_GUID = "D47DC863-9F47-4E19-A9BF-437436AD0CA2"
    Friend Const TypeProfitBaseFields_GUID = "5DE652DD-91A2-4663-BB02-B52D5E2B4C99"
    Friend Const TypePlaceOrderDetails_GUID = "7C354C39-9BEC-457F-AE34-CEF999DABCF7"
    '=====================================================================
    '=====================================================================
    'trading algo structures
    '=====================================================================
    ' VTEquity Set Classes

    Friend Const TypeExitInfo_GUID = "FE4AB6A8-7DF4-4DC0-B1A0-F5845D096C56"

    ''' <summary>
    ''' TypeExitInfo_GUID and TypePositionInfo_GUID are separate structure ids.
    ''' enuStrategyExitType_GUID is an enum id with no link by value.
    ''' </summary>
    Friend Const TypePositionInfo_GUID = "35F5FBD0-0489-4F04-A86C-B8D489BD7E76"
    '=====================================================================
    '=====================================================================
    'analyze structures
    '=====================================================================
    Friend Const TypeSimulationParams_GUID = "021DA22C-E1CE-4100-B5DC-8BA92ECFF97E"

    ''' <summary>
    ''' TypeStrategyFinderSettings_GUID differs from TypeHotStrategyFinderSettings_GUID; the Hot
    ''' prefix names another structure.
    ''' </summary>
    Friend Const TypeStrategyFinderSettings_GUID = "91531571-D800-4760-8D09-6DB2815D6334"
    Friend Const TypeStrategyRecord_GUID = "D6AA63A4-44DE-40A3-99AB-BACBDB1A8195"
    Friend Const tScale_GUID = "C31DEEB7-4BCD-4AC5-9D3C-3D8844D44D9C" 'in the shareddatatypes
    Friend Const TypeUserScale_GUID = "C3186154-719F-452F-8073-F92CD4FE6121"
    ''' <summary>
    ''' enuGroupVotingMethod_GUID is an enum id listed among structure ids, and its placement does
    ''' not change what it identifies.
    ''' </summary>
    Friend Const enuGroupVotingMethod_GUID = "D87FBFDA-D6F9-4716-AC44-7520CF1AB987"
    Friend Const TypeGroupTraderSettings_GUID = "700A6BEB-DF2F-4F18-BD3B-CC9E0D563B71"
    'Types from WorldObjects
    '=====================================================================
    '=====================================================================
    Friend Const enuTrendlineLineProp_GUID = "B9917B36-9AFD-4986-85FF-80390E0E65FC"
    Friend Const enuTrendlineProp_GUID = "FAB544DD-60E4-4823-8A8E-4E96CF88A872"
    Friend Const enuFulcrumProp_GUID = "9026855F-827D-4E1D-97CD-F89F9C0AD1E4"
    Friend Const TypePoint_GUID = "44AD779E-8D32-4155-A6B8-B11CBD770ED5"
    ''' <summary>
    ''' t_RTFieldChange_GUID has an underscore after its t prefix, unlike tScale_GUID and
    ''' tSymbol_GUID. VB treats tRTFieldChange_GUID as a different, undeclared name.
    ''' </summary>
    Friend Const t_RTFieldChange_GUID = "2A079A48-C2CF-4465-85A3-B6D77ECCC895"
    Friend Const TypeBarInfo_GUID = "D75C37E4-1F1B-42E8-BFC5-41C993A5FF1D"
    'In the data objects
    Friend Const TypeQuoteInfo_GUID = "ADCB8953-C36F-4AA2-A22D-D52EFF520B3B"
    'used in global events

    Friend Const enuChartSpeed_GUID = "34AC1DAD-A335-444B-A8CD-D29B0E96F623"
    '=====================================================================
    '=====================================================================
    'Portsim Types
    '=====================================================================
    '=====================================================================
    Friend Const enuTradeTypes_GUID = "5777E39A-592F-46E5-AE3E-87260C3F4FD2"
    ''' <summary>
    ''' enuListRunOptions_GUID and enumRunType_GUID are separate. enuTradeTypes_GUID above differs
    ''' from enuTradeType_GUID in the position enums by one letter and in value.
    ''' </summary>
    Friend Const enuListRunOptions_GUID = "902CD288-376A-45CB-95E5-B27ECA9D4F97"
    '=====================================================================
    '=====================================================================
    'Neural Net Types
    '=====================================================================
    '=====================================================================
    Friend Const enuStrategyExitType_GUID = "D83932CE-62C0-4310-990E-4BF6E01A20EC"
    Friend Const enuStrategyOptimizationType_GUID = "03F3321B-525A-4776-870F-01C36A745905"

    ''' <summary>
    ''' The HotStrategyFinder structure ids are five separate values: Settings, Stats, Results, Bin
    ''' and RunResults.
    ''' </summary>
    Friend Const TypeHotStrategyFinderSettings_GUID = "264E7CDF-204A-4A74-A434-BAF95446D337"
    Friend Const TypeHotStrategyFinderStats_GUID = "53B5CB6A-07AB-409D-B290-A7885DE226EC"
    Friend Const TypeHotStrategyFinderResults_GUID = "72890D67-43A8-401C-BDF7-F3237A8C0AB1"
    Friend Const TypeHotStrategyFinderBin_GUID = "F3690FDD-DCB4-448A-92B8-1FA150DACD45"

    Friend Const TypeHotStrategyFinderRunResults_GUID = "951A69E3-B616-4304-A653-FCAA14637B8F"
    '=====================================================================
    '=====================================================================
    'Scripting Types
    Friend Const enuPivotPointType_GUID = "4E2F84EA-3103-49A5-B8C3-A28F3F82BB2E"
    '=====================================================================
    '=====================================================================
    'Shared DataTypes
    '=====================================================================
    '=====================================================================
    Friend Const TypeSortRecord_GUID = "FFF62048-B72C-4667-AB3C-866270AB16E4"
    ''' <summary>
    ''' enuSortType_GUID and TypeSortRecord_GUID are an enum id and a structure id with separate
    ''' values.
    ''' </summary>
    Friend Const enuSortType_GUID = "D4030872-4F58-4A82-931A-2A5579E3A880"
    '=====================================================================
    '=====================================================================
    'Position Manager IDs
    '=====================================================================
    '=====================================================================
    'Manager Libary Classes
    Friend Const COrderStrategy_GUID = "60A953D8-617E-454D-8E27-B7080697B8C3"
    ''' <summary>
    ''' Each manager class here needs a class id that is unique across this whole module, not only
    ''' within this group.
    ''' </summary>
    Friend Const COrderTradePlan_GUID = "19525406-09F1-45F1-A15F-AF99A0D793B7"
    ''' <summary>
    ''' CEquityParameters_GUID, CEquityOrder_GUID, CEquityStatistics_GUID and CEquityRunDetails_GUID
    ''' are class ids whose names begin with C, not I. CEquityOrder_GUID still differs from
    ''' IOrder_GUID.
    ''' </summary>
    Friend Const CEquityParameters_GUID = "9290A8A4-2559-4B1E-80D5-BB1C6ACFE237"
    Friend Const CEquityOrder_GUID = "EDB1FB86-705D-4FB6-AF39-30986D6BF0CF"
    Friend Const CEquityStatistics_GUID = "C730801B-B627-467E-8C04-8C345DA1A0A8"
    Friend Const CEquityRunDetails_GUID = "D3F154F9-AD13-4BC5-8D4A-97BB05DF3926"
    '=====================================================================
    '=====================================================================
    'Position Manager IDs
    '=====================================================================
    '=====================================================================


    Friend Const enuPrice_GUID = "EB8576C3-94B3-44CB-8A18-8172F7C88DC8"
    'used in the flgrid.ocx


    Friend Const enuFLGrid_GUID = "5426EC6E-348C-447E-8331-0BB1B62CF0CC"
    Friend Const enuDeleteData_GUID = "7CE6701A-1A7B-4691-91EB-DD03D664610F"

    'Used in: IBaseccchart and IBasechartface
    Friend Const TypeCCSymbol_GUID = "331AD0F3-734C-4945-ABF0-FAE81BB5DA4D"
    ' =====================================================================
    ' IDs for enums in vtBase80.dll for our chartControl
    ' =====================================================================
    '=====================================================================
    '=====================================================================
    Friend Const enuSignalAlertDirection_GUID = "60D9D8E9-C607-4878-9408-7061295B6D17"

    ''' <summary>
    ''' TypePatterinfo_GUID must be referenced with exactly this spelling, since VB ignores only
    ''' case, not missing letters.
    ''' </summary>
    Friend Const TypePatterinfo_GUID = "B9153692-C5BC-41ED-9627-F7304AF7C8B4"
    '=====================================================================

    Friend Const enuImportType_GUID = "BA9279B3-44A5-4330-8F00-B6D69FA80D74"
    '=====================================================================
    '=====================================================================
    'the grapher uses these for tuning the lines.
    '=====================================================================
    '=====================================================================
    Friend Const enuPitchforkProp_GUID = "F2F1D0B2-2CB6-4DE7-907E-E26E7F97B17B"

    ''' <summary>
    ''' enuOutRangeProp_GUID and enuPitchforkProp_GUID are two of the grapher property enum ids,
    ''' along with enuTrendlineProp_GUID, enuTrendlineLineProp_GUID and enuFulcrumProp_GUID, and all
    ''' five differ.
    ''' </summary>
    Friend Const enuOutRangeProp_GUID = "66A60262-2805-4AAC-B7F9-CD7B91CC3879"
    '=====================================================================
    '=====================================================================
    'OIC and BS
    '=====================================================================
    '=====================================================================
    Friend Const TypeOptionCurvesInfo_Guid = "C66FF810-A60E-46AD-9442-B538CBEF2ABB"
    '=====================================================================
    '=====================================================================
    'trade plan screen info types
    '=====================================================================
    '=====================================================================
    Friend Const TypeTradePlanStateOrder_GUID = "4255B713-405C-400F-86CA-6B04A10058C1"
    ''' <summary>
    ''' TypeTradePlanStateOrder_GUID and its two neighbours are structure ids separate from
    ''' TypeTradePlanState_GUID. Suffix spelling varies across the module, as
    ''' TypeOptionCurvesInfo_Guid shows, but VB ignores case, so _Guid and _GUID reach the same
    ''' constant.
    ''' </summary>
    Friend Const TypeTradePlanStateVirtual_GUID = "4FE391D8-2406-4BF1-AB8E-BB5891920EEF"
    Friend Const TypeTradePlanStateFulcrum_GUID = "D6F225AD-18AB-4F59-ADA9-EC3383E3CBF5"
    '=====================================================================
    '=====================================================================
    'these are for the rtclient...
    '=====================================================================
    '=====================================================================
    'Broker APIs
    Friend Const enuHigherTimeframesMethod_GUID = "5FBFBEE3-43EA-4E50-99B6-B7DD3B45AC9C"
    '=====================================================================
    '=====================================================================
    Friend Const eenuPasteSymbolsAction_GUID = "EB2F2E97-887C-451c-A225-F8D9F3E94235"
    '=====================================================================
    '=====================================================================
    'options
    '=====================================================================
    '=====================================================================
    'In order to properly load, the options objects must have this enum...
    Friend Const enuOptionType_GUID = "2C840640-85E3-4ff5-B92A-72A85060B9E7"
    '=====================================================================
    '=====================================================================
    'option modeler enums
    'used in IOptionSearchDistance and IOptionSearchSettings
    Friend Const enuModelingDataUpdate_GUID = "38588533-9934-4daf-B838-4364DA490AA2"
    '=====================================================================
    '=====================================================================
    'ONTBCalcPrice enum
    '=====================================================================
    '=====================================================================
    Friend Const enuNTBCalcPrice_GUID = "469B4167-72F1-40dd-952C-39160D7546F9"
    '=====================================================================
    '=====================================================================
    'VBasetakeout classes
    '=====================================================================
    '=====================================================================
    Friend Const ctlBase_GUID = "F194BC0D-88B5-4602-A3FA-DBBC4DB64A2C"
    ''' <summary>
    ''' ctlNSListViewExtended_GUID and ctlVB6UserControlBase_GUID are control ids separate from
    ''' ctlBase_GUID.
    ''' </summary>
    Friend Const ctlNSListViewExtended_GUID = "1BE8D4B9-C648-4BFB-A55E-8F63E7FCE717"
    Friend Const ctlVB6UserControlBase_GUID = "291C3A6B-0B88-4740-B3FA-78D33AF8A325"
    '=====================================================================
    '=====================================================================
    'Analyze Classes
    '=====================================================================
    '=====================================================================
    Friend Const CEntryDetails_GUID = "73FFCC33-8225-41F3-8A9D-56B148099776"
    Friend Const CChromosome_GUID = "8EA80635-7A63-4FB6-A3CE-A55A4AABDEB5"
    ''' <summary>
    ''' CPNFBox_GUID and CPNFColumn_GUID are separate class ids, and enuBoxStyle_GUID is an enum id
    ''' with its own value.
    ''' </summary>
    Friend Const CPNFBox_GUID = "4A1BC9C7-03B7-4B5B-BE59-6C16596A1A65"
    Friend Const CPNFColumn_GUID = "9AF8C1AE-2FAF-45F9-9EF6-50034B8D3638"
    '=====================================================================
    '=====================================================================
    'combined forms pieces
    '=====================================================================
    '=====================================================================
    Friend Const frmBaseClassID = "CDB20A50-0406-451E-83C1-BBA969079646"
    ''' <summary>
    ''' This is the interface id paired with frmBaseClassID above. It is kept separate so that the
    ''' class and its default interface register under different ids.
    ''' </summary>
    Friend Const frmBaseInterfaceID = "DCC6267A-ECC6-426D-A0BC-A9C999FBD318"
    ''' <summary>
    ''' This is the event id, for the source interface through which COM clients receive events. It
    ''' is a third id, separate from the class id and the interface id.
    ''' </summary>
    Friend Const frmBaseEventID = "3B4F185B-42B4-4C11-972B-8BD102E1FA90"
    '=====================================================================
    '=====================================================================
    'World Manager Classes
    '=====================================================================
    '=====================================================================
    Friend Const IWorldManager_GUID = "08C9450B-D1FB-463C-AF56-5BDB3A3404BB"

    '=====================================================================
    'Pair Trader Module
    '=====================================================================
    Friend Const IPairTraderModuleBase_GUID = "6850BF30-33BD-492F-85E7-D808240FF2A7"

End Module

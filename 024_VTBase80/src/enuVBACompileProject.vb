<Global.System.Runtime.InteropServices.Guid("5D384C21-8066-454B-AADF-7B4ED7B0DDB2")> Public Enum enuVBACompileProject
    ''' <summary>
    ''' enuCompileInvalid is 0. The group members run from 1 to 8, and the single-project members
    ''' from 9 to 18.
    ''' </summary>
    enuCompileInvalid
    enuCompileAll
    enuCompileAllUserDefined
    enuCompileAllUserDefinedGlobal
    enuCompileAllLists
    enuCompileAllStrategies
    enuCompileAllColorCharts
    enuCompileAllTradePlans
    enuCompileAllSetups
    enuCompileGlobal
    enuCompileOuterloop
    enuCompileUserDefined
    enuCompileLists
    enuCompileStrategies
    enuCompileColorCharts
    enuCompileTradePlans
    enuCompileSetups
    enuCompileOptionTargets
    enuCompileTradeScopes
    ' The same members under the names the script IDE (028 CIDE) uses: the groups, then the
    ' single projects.
    enuNone = enuCompileInvalid
    enuAllTemplates = enuCompileAll
    enuCustomProjects = enuCompileAllUserDefined
    enuTemplates = enuCompileAllUserDefinedGlobal
    enuListTemplates = enuCompileAllLists
    enuStrategyTemplates = enuCompileAllStrategies
    enuColorChartsTemplates = enuCompileAllColorCharts
    enuTradePlansTemplates = enuCompileAllTradePlans
    enuSetupsTemplates = enuCompileAllSetups
    enuGlobalAndOmniPilot = enuCompileGlobal
    enuOmniPilotOnly = enuCompileOuterloop
    enuCustomProject = enuCompileUserDefined
    enuListTemplate = enuCompileLists
    enuStrategyTemplate = enuCompileStrategies
    enuColorChartsTempl = enuCompileColorCharts
    TradePlansTemplates = enuCompileTradePlans
    SetupsTemplates = enuCompileSetups
    enuOptionsTargets = enuCompileOptionTargets
    TradeScopesTemplates = enuCompileTradeScopes
    ' The scan lists' technical formulas, under the name the data library (GalteRix) uses.
    enuVBA_TechScan = enuCompileLists
    ' The names the voting engine (018) uses for these values:
    vbcTradePlan = enuCompileTradePlans
    enuVBACPStrategy = enuCompileStrategies
    TS_pSTRA = enuCompileStrategies
    kStrategyPrivate = enuCompileStrategies
    Studies = enuCompileColorCharts
    AutomationScript = enuCompileOuterloop
    FitnessFunctions = enuCompileSetups
    ReportingScript = enuCompileLists
End Enum

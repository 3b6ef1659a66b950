Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTBase80.modOTError

''' <summary>
''' Shared service references for the whole library. Each field starts as Nothing and must be
''' assigned before use, except gfrmThreadSynch.
''' </summary>
Public Module modUtilityMain
#Region "Constants"
    Friend Const PROJECT_NAME As String = "Utility"
    Friend Const PROJECT_NAME_SHORT As String = "Utility"
    Friend Const PROJECT_NAMESPACE As String = "VTUtility80"
#End Region

#Region "TIER 1 Globals"
    Public goGlobals As CGlobals

    Public goVote As IStrategyManager
    'NOTE: vote manager
    Public gfrmThreadSynch As New frmThreadSynch
    'NOTE: thread synch dialog
    Public goTradePeriodMgr As ITradePeriodMgr
    'NOTE: tp manager
    Public goProfileIni As CIni
    'NOTE: profile based preferences (stored in registry)
    Public goProfile As CProfile
    'NOTE: the open profile
#End Region

#Region "TIER 2 Globals"
    Public goWorld As VTBase80.IWorld
    Public goBrokerManager As VTBase80.IBrokerManager
    Public goAlertManager As VTBase80.IAlertManager

    Public goMainWindow As VTBase80.IWindowInfo
    Public goIDataServer As VTBase80.IDataServer

    Public goChartTemplateManager As VTBase80.IChartTemplateManager
    'NOTE: chart template manager

    Public goEasySetupManager As VTBase80.IEasySetupManager
    'NOTE: easy setup manager

    Public goOmniDataDownload As VTBase80.IOmniDataDownload
    'NOTE: SPIKE. Has to be initialized
    Public goOmniDataBatchDownload As VTBase80.IOmniDataBatchDownload
    'NOTE: SPIKE

    Public goOptionsDataManager As VTBase80.IOptionsDataManager
    'NOTE: option trade  manager
    Public goOTProcessCallback As VTBase80.IOTProcessCallback
    'NOTE: option trade process callback
#End Region
End Module

''' <summary>
''' Lists per-symbol commands as single-bit flags from &amp;H1 to &amp;H8000, so a request combines
''' them with Or. For example, analyze plus run strategies is &amp;H20 Or &amp;H40 = &amp;H60. The
''' aliases reuse three of those bits, and only eCmdUpdateGeometry adds a new one.
''' </summary>
<Global.System.Runtime.InteropServices.Guid("9A3BADF4-CE64-482A-B0B5-697CDF8D7BCD")> Public Enum enuSymbolCommand
    enuSymbolOnlyProcessIfExistingAsChart = &H1
        enuInterpretSymbolAsCommand = &H2
        enuSymbolCopyDataFields = &H4
        enuSymbolDownloadDataOnDemand = &H8
        enuSymbolDownloadDataForced = &H10
        enuSymbolAnalyze = &H20
        enuSymbolRunStrategies = &H40
        enuSymbolRunPatterns = &H80
        enuSymbolAnalyzeForceBT = &H100
        enuSymbolAnalyzeAsNeeded = &H200
        enuSymbolCacheData = &H400
        enuSymbolCalculateIndicatorColumns = &H800
        enuSymbolCalculateEasyColumns = &H1000
        enuSymbolUpdateOptionChain = &H2000
        enuSymbolUpdateOptionModeledData = &H4000
    ' The names the process library (020) uses for these values:
    eCmdAnalyze = enuSymbolAnalyze
    eCmdRecalculateIndicatorData = enuSymbolCalculateIndicatorColumns
    eCmdUpdateSetups = enuSymbolCalculateEasyColumns
    ' A command of its own: recalculate the chart geometry.
    eCmdUpdateGeometry = &H8000
    End Enum

<System.Runtime.InteropServices.Guid("33368B06-4A31-4A9E-98B9-4A9BFCB656E2")> _
Public Interface IOTAnalyzeNotify

    ''' <summary>
    ''' The members have no explicit values, so they number 0 to 2 in declaration order. Reordering
    ''' them changes those numbers.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("47F1ADB5-F81F-49D2-A817-5F9B6C2DE704")> _
    Enum enuAnalysisChangedType
        enuAnalysis_SeizePtrUsage
        enuAnalysis_PtrChanged
        enuAnalysis_StatusChanged
        ' The names the process library (020) uses for these values:
        enuColObjChange = enuAnalysis_PtrChanged
        ' The votes are to be read again.
        allReloadVote = 3
    End Enum

    ''' <summary>
    ''' Both notifications pass the analysis object and the affected periodicity and compression.
    ''' </summary>
    Sub NotifyVote(ByVal oAnalysis As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub NotifyChange(ByVal oAnalysis As IAnalyze, ByVal nMessage As enuAnalysisChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ReadOnly Property Name() As String

End Interface

Option Strict Off
Option Explicit On
Imports VTBase80
Imports VTUtility80

Partial Public Class CAnalyze
    Implements IOTDataNotify, IAnalyze, IDisposable

    ' The symbol's data (from the data server) and its symbol record.
    Private moData As CRTData
    Private moSymbol As INSSymbol = New CSymbol

    ' When the data and the signals were last brought up to date (against the profile's and the
    ' strategy manager's change dates).
    Private mdUpdatedData As Date
    Private mdUpdatedSignals As Date

    Private mbShowReinforcedSignals As Boolean
    ' Analysis over all the bars rather than the new ones only.
    Private mbFullRun As Boolean

    Public Sub New()
        mcolNotify = New Collection
        ReDim matPCS(-1)
    End Sub

    ''' <summary>
    ''' Like UpdatePSLab for the pattern information: in lab dump mode, with lab patterns shown, the
    ''' focus list gets the symbol's patterns of each strength.
    ''' </summary>
    Private Sub UpdatePatternsInfoInLabMode(ByVal oDP As COTDPBase, ByVal oTP As INSTradePeriodPC, ByVal dStartDate As Date)
        If Not goGlobals.LabmodeDump OrElse Not goGlobals.LabShowPatterns Then Exit Sub
        For nStrength As Integer = enuPatternPower.enuPatternPower1 To enuPatternPower.enuPatternPower5
            UpdateSymbolPatternStats(oDP, CType(nStrength, enuPatternPower))
        Next
    End Sub

End Class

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

End Class

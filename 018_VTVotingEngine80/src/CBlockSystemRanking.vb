Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTUtility80

''' <summary>
''' Ranks the sources a vote is taken over, best first, so that a best-ranked vote follows the
''' best of them: the child signals by the statistics of their vote lines, the tracks by their
''' own statistics. The rank is the top score (APR times hit rate), the APR or the hit rate of the
''' backtest (enuOrderMethod). A track ranked below the first NumSystems passes no more (0 keeps
''' every track).
''' </summary>
Public Class CBlockSystemRanking
    Inherits CVotingBlockBase

    Public Enum enuOrderMethod
        enuTopScore = 0
        enuAPR = 1
        enuHitRate = 2
    End Enum

    Private mnOrderMethod As enuOrderMethod = enuOrderMethod.enuTopScore
    Private mnNumSystems As Integer

    Public Overrides Function Name() As String
        Return "Ranking"
    End Function

    Public Overrides Function Description() As String
        Select Case mnOrderMethod
            Case enuOrderMethod.enuAPR : Return TL("Ranked by APR")
            Case enuOrderMethod.enuHitRate : Return TL("Ranked by hit rate")
        End Select
        Return TL("Ranked by top score")
    End Function

    Public Overrides Function LongDescription() As String
        Return TL("Ranks the systems or strategies of a vote by their backtest statistics.")
    End Function

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Property OrderMethod() As enuOrderMethod
        Get
            Return mnOrderMethod
        End Get
        Set(ByVal nValue As enuOrderMethod)
            If nValue <> mnOrderMethod Then mbDirty = True
            mnOrderMethod = nValue
        End Set
    End Property

    Public Property NumSystems() As Integer
        Get
            Return mnNumSystems
        End Get
        Set(ByVal nValue As Integer)
            If nValue <> mnNumSystems Then mbDirty = True
            mnNumSystems = nValue
        End Set
    End Property

    Protected Overrides Sub ReadSettings(ByVal oIni As CIni)
        mnOrderMethod = CType(oIni.LoadData("General", "RateSystemsBy", CInt(enuOrderMethod.enuTopScore)), enuOrderMethod)
        mnNumSystems = oIni.LoadData("General", "NumSystems", 0)
    End Sub

    Protected Overrides Sub WriteSettings(ByVal oIni As CIni)
        oIni.SaveData("General", "RateSystemsBy", CInt(mnOrderMethod))
        oIni.SaveData("General", "NumSystems", mnNumSystems)
    End Sub

    Public Sub InitUI(ByVal oControl As ctlBlockSystemRanking, ByVal bEnabled As Boolean, ByVal delAddParam As DelegateAddStrategyFinderParameter)
        mdelAddParam = delAddParam
        oControl.SetValues(mnOrderMethod, mnNumSystems, bEnabled)
    End Sub

    Public Sub GetValuesFromUI(ByVal oControl As ctlBlockSystemRanking)
        Dim nMethod As enuOrderMethod
        Dim nNumSystems As Integer
        oControl.GetValues(nMethod, nNumSystems)
        OrderMethod = nMethod
        NumSystems = nNumSystems
    End Sub

    Private Function Rank(ByVal fAPR As Single, ByVal nHitRate As Integer) As Single
        Select Case mnOrderMethod
            Case enuOrderMethod.enuAPR : Return fAPR
            Case enuOrderMethod.enuHitRate : Return nHitRate
        End Select
        Return fAPR * nHitRate / 100.0!
    End Function

    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase)
        Dim sNativeStack As String = String.Empty
        Try
            If oSignals Is Nothing Then Exit Sub

            If oSignals.NumChildSignals > 1 Then
                Dim nNum As Integer = oSignals.NumChildSignals
                Dim aoChild(nNum - 1) As CVotingSignalsBase
                Dim afRank(nNum - 1) As Single
                For i As Integer = 0 To nNum - 1
                    Dim tStats As TSTATS
                    aoChild(i) = oSignals.ChildSignals(i)
                    If aoChild(i) IsNot Nothing Then
                        aoChild(i).VotedStatistics(nPeriodicity, nCompression, tStats)
                        afRank(i) = -Rank(tStats.btapr, tStats.bthr)
                    End If
                Next i
                ' Stable: sources of the same rank keep their order.
                Dim anOrder() As Integer = Enumerable.Range(0, nNum).OrderBy(Function(n) afRank(n)).ToArray()
                For i As Integer = 0 To nNum - 1
                    oSignals.ChildSignals(i) = aoChild(anOrder(i))
                Next i
            Else
                Dim nNum As Integer = oSignals.NumTracks(nPeriodicity, nCompression)
                Dim afRank(nNum - 1) As Single
                Dim asName(nNum - 1) As String
                Dim abForced(nNum - 1) As Boolean
                For i As Integer = 0 To nNum - 1
                    Dim tStats As TypeSysStats
                    Dim bPassed As Boolean, nSysPeriodicity As enuPeriodicity, nSysCompression As Short, nColor As Integer
                    Dim anSig() As Integer = Nothing, anRec() As Integer = Nothing
                    oSignals.TrackSignals(nPeriodicity, nCompression, i, asName(i), bPassed, abForced(i), nSysPeriodicity, nSysCompression, anSig, anRec, nColor)
                    oSignals.TrackStatistics(nPeriodicity, nCompression, i, tSettings.dBTEndDate, tStats)
                    afRank(i) = Rank(tStats.fAPR, tStats.nHitRate)
                Next i
                ' The names are taken first: moving a track into its slot swaps it with another.
                Dim anOrder() As Integer = Enumerable.Range(0, nNum).OrderByDescending(Function(n) afRank(n)).ToArray()
                For i As Integer = 0 To nNum - 1
                    oSignals.UpdateTrackIndex(nPeriodicity, nCompression, asName(anOrder(i)), i, mnNumSystems = 0 OrElse i < mnNumSystems, abForced(anOrder(i)))
                Next i
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

End Class

Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTUtility80

''' <summary>
''' Votes several sources into one vote line: the child signals of the signals it is given (each
''' child's vote line), or else its passed tracks (the systems' signals). Each source is long,
''' short or flat from its last signal; a source's entry counts for Tolerance bars after it when
''' Tolerance is above 0. The voted direction is that of the best ranked source in a position
''' (the first, after the ranking block's order), of more than half the sources, or of all of them
''' (enuVoteMethod). A change of the voted direction gives a signal: 1 long, 2 short, 4 / 8 the
''' exit of a long / short; a new entry of a source in the voted direction gives a reinforcing
''' signal (512 / 1024) unless IgnoreReinforcedSignals. Each record's long and short scores are the
''' numbers of sources long and short there; each signal's source reads "UniqueID|source|source..."
''' with the sources that voted for it.
''' </summary>
Public Class CBlockVoting
    Inherits CVotingBlockBase

    Public Enum enuVoteMethod
        enuBestRank = 0
        enuMajority = 1
        enuConsensus = 2
    End Enum

    Private mnVoteMethod As enuVoteMethod = enuVoteMethod.enuBestRank
    Private mnTolerance As Integer
    Private mbIgnoreReinforcedSignals As Boolean

    Public Overrides Function Name() As String
        Return "Voting"
    End Function

    Public Overrides Function Description() As String
        Select Case mnVoteMethod
            Case enuVoteMethod.enuMajority : Return TL("Majority vote")
            Case enuVoteMethod.enuConsensus : Return TL("Consensus vote")
        End Select
        Return TL("Best ranked vote")
    End Function

    Public Overrides Function LongDescription() As String
        Return TL("Votes the signals of several systems or strategies into one vote line.")
    End Function

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Property VoteMethod() As enuVoteMethod
        Get
            Return mnVoteMethod
        End Get
        Set(ByVal nValue As enuVoteMethod)
            If nValue <> mnVoteMethod Then mbDirty = True
            mnVoteMethod = nValue
        End Set
    End Property

    ''' <summary>Bars a source's entry keeps counting after it; 0 for as long as the source holds it.</summary>
    Public Property Tolerance() As Integer
        Get
            Return mnTolerance
        End Get
        Set(ByVal nValue As Integer)
            If nValue <> mnTolerance Then mbDirty = True
            mnTolerance = nValue
        End Set
    End Property

    Public Property IgnoreReinforcedSignals() As Boolean
        Get
            Return mbIgnoreReinforcedSignals
        End Get
        Set(ByVal bValue As Boolean)
            mbIgnoreReinforcedSignals = bValue
        End Set
    End Property

    Protected Overrides Sub ReadSettings(ByVal oIni As CIni)
        mnVoteMethod = CType(oIni.LoadData("General", "FilterMethod", CInt(enuVoteMethod.enuBestRank)), enuVoteMethod)
        mnTolerance = oIni.LoadData("General", "Tolerance", 0)
    End Sub

    Protected Overrides Sub WriteSettings(ByVal oIni As CIni)
        oIni.SaveData("General", "FilterMethod", CInt(mnVoteMethod))
        oIni.SaveData("General", "Tolerance", mnTolerance)
    End Sub

    Public Sub InitUI(ByVal oControl As ctlBlockVoting, ByVal bEnabled As Boolean, ByVal bShowTolerance As Boolean, ByVal bShowReinforced As Boolean)
        oControl.SetValues(mnVoteMethod, mnTolerance, mbIgnoreReinforcedSignals, bEnabled, bShowTolerance, bShowReinforced)
    End Sub

    Public Sub GetValuesFromUI(ByVal oControl As ctlBlockVoting)
        Dim nMethod As enuVoteMethod
        Dim nTolerance As Integer
        Dim bIgnore As Boolean
        oControl.GetValues(nMethod, nTolerance, bIgnore)
        VoteMethod = nMethod
        Tolerance = nTolerance
        mbIgnoreReinforcedSignals = bIgnore
    End Sub

    ' One source of the vote: its name and its signals, record ascending.
    Private Structure TypeSource
        Dim sName As String
        Dim anSig() As Integer
        Dim anRec() As Integer
        Dim nNumSig As Integer
        Dim nNext As Integer
        Dim nState As Integer
        Dim nStateRec As Integer
    End Structure

    Private Function GetSources(ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As List(Of TypeSource)
        Dim colSources As New List(Of TypeSource)
        Dim tSource As TypeSource

        If oSignals.NumChildSignals > 0 Then
            For i As Integer = 0 To oSignals.NumChildSignals - 1
                Dim oChild As CVotingSignalsBase = oSignals.ChildSignals(i)
                If oChild Is Nothing Then Continue For
                tSource = New TypeSource
                tSource.sName = oChild.UniqueID
                tSource.nNumSig = oChild.VotedSignals(nPeriodicity, nCompression, tSource.anSig, tSource.anRec, Nothing, Nothing)
                If tSource.nNumSig > 0 Then colSources.Add(tSource)
            Next i
        Else
            For i As Integer = 0 To oSignals.NumTracks(nPeriodicity, nCompression) - 1
                Dim bPassed As Boolean, bForced As Boolean
                Dim nSysPeriodicity As enuPeriodicity, nSysCompression As Short, nColor As Integer
                tSource = New TypeSource
                tSource.nNumSig = oSignals.TrackSignals(nPeriodicity, nCompression, i, tSource.sName, bPassed, bForced, nSysPeriodicity, nSysCompression, tSource.anSig, tSource.anRec, nColor)
                If (bPassed Or bForced) AndAlso tSource.nNumSig > 0 Then colSources.Add(tSource)
            Next i
        End If
        Return colSources
    End Function

    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase)
        Dim sNativeStack As String = String.Empty
        Try
            Dim colSources As List(Of TypeSource)
            Dim aSources() As TypeSource
            Dim nNumRec As Integer = oDP.NumRec
            Dim anLong(nNumRec - 1) As Short, anShort(nNumRec - 1) As Short
            Dim colSig As New List(Of Integer), colRec As New List(Of Integer), colSrc As New List(Of String)
            Dim nVoted As Integer, nPrevVoted As Integer
            Dim nLong As Integer, nShort As Integer
            Dim nEndRec As Integer = Math.Min(nNumRec - 1, lStartRec + lNumRec - 1)
            Dim abNewEntry() As Boolean

            If oSignals Is Nothing Then Exit Sub
            colSources = GetSources(oSignals, nPeriodicity, nCompression)
            aSources = colSources.ToArray()
            ReDim abNewEntry(aSources.Length - 1)

            For nRec As Integer = 0 To nEndRec
                nLong = 0 : nShort = 0
                For s As Integer = 0 To aSources.Length - 1
                    abNewEntry(s) = False
                    With aSources(s)
                        Do While .nNext < .nNumSig AndAlso .anRec(.nNext) <= nRec
                            If .anRec(.nNext) = nRec Then
                                Dim nSig As Integer = .anSig(.nNext)
                                Dim nSign As modSignals.enuSigSign = modSignals.PureSigSign(nSig)
                                If nSign <> modSignals.enuSigSign.enuNone Then
                                    .nState = CInt(nSign)
                                    .nStateRec = nRec
                                    abNewEntry(s) = True
                                ElseIf (nSig And (enuSignal.StopSignal Or enuSignal.StopSignalShort Or enuSignal.ExitLong Or enuSignal.ExitShort)) <> 0 Then
                                    .nState = 0
                                ElseIf modSignals.SigSign(nSig) <> modSignals.enuSigSign.enuNone AndAlso CInt(modSignals.SigSign(nSig)) = .nState Then
                                    abNewEntry(s) = True
                                End If
                            End If
                            .nNext += 1
                        Loop
                        If mnTolerance > 0 AndAlso .nState <> 0 AndAlso nRec - .nStateRec > mnTolerance Then .nState = 0
                        If .nState > 0 Then nLong += 1
                        If .nState < 0 Then nShort += 1
                    End With
                Next s
                anLong(nRec) = CShort(nLong)
                anShort(nRec) = CShort(nShort)

                nVoted = VoteOf(aSources, nLong, nShort)
                If nVoted <> nPrevVoted Then
                    If nVoted > 0 Then
                        AddVote(colSig, colRec, colSrc, enuSignal.BuySignal, nRec, aSources, 1, Nothing)
                    ElseIf nVoted < 0 Then
                        AddVote(colSig, colRec, colSrc, enuSignal.SellSignal, nRec, aSources, -1, Nothing)
                    ElseIf nPrevVoted > 0 Then
                        AddVote(colSig, colRec, colSrc, enuSignal.StopSignal, nRec, aSources, 0, Nothing)
                    Else
                        AddVote(colSig, colRec, colSrc, enuSignal.StopSignalShort, nRec, aSources, 0, Nothing)
                    End If
                ElseIf nVoted <> 0 AndAlso Not mbIgnoreReinforcedSignals Then
                    For s As Integer = 0 To aSources.Length - 1
                        If abNewEntry(s) AndAlso aSources(s).nState = nVoted Then
                            AddVote(colSig, colRec, colSrc, IIf(nVoted > 0, enuSignal.BuyRepeat, enuSignal.SellRepeat), nRec, aSources, nVoted, abNewEntry)
                            Exit For
                        End If
                    Next s
                End If
                nPrevVoted = nVoted
            Next nRec

            Dim anSig() As Integer = colSig.ToArray(), anRec() As Integer = colRec.ToArray()
            Dim asSources() As String = colSrc.ToArray()
            oSignals.SetVoteLine(nPeriodicity, nCompression, nNumRec, anSig.Length, anSig, anRec, anLong, anShort)
            oSignals.SetVoteLineSource(nPeriodicity, nCompression, asSources.Length, asSources)
            oSignals.VotedPassed = anSig.Length > 0

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ' The voted direction: 1 long, -1 short, 0 flat.
    Private Function VoteOf(ByVal aSources() As TypeSource, ByVal nLong As Integer, ByVal nShort As Integer) As Integer
        Dim nNum As Integer = aSources.Length
        If nNum = 0 Then Return 0
        Select Case mnVoteMethod
            Case enuVoteMethod.enuMajority
                If nLong * 2 > nNum Then Return 1
                If nShort * 2 > nNum Then Return -1
            Case enuVoteMethod.enuConsensus
                If nLong = nNum Then Return 1
                If nShort = nNum Then Return -1
            Case Else
                For s As Integer = 0 To nNum - 1
                    If aSources(s).nState <> 0 Then Return aSources(s).nState
                Next s
        End Select
        Return 0
    End Function

    ' A vote signal with its sources: those in nDirection (only those with a new entry when
    ' abOnly is given), or for an exit, all still in a position.
    Private Sub AddVote(ByVal colSig As List(Of Integer), ByVal colRec As List(Of Integer), ByVal colSrc As List(Of String), ByVal nSig As Integer, ByVal nRec As Integer, ByVal aSources() As TypeSource, ByVal nDirection As Integer, ByVal abOnly() As Boolean)
        Dim sSource As String = msUniqueID
        For s As Integer = 0 To aSources.Length - 1
            If abOnly IsNot Nothing AndAlso Not abOnly(s) Then Continue For
            If aSources(s).nState = nDirection Then sSource &= "|" & aSources(s).sName
        Next s
        colSig.Add(nSig)
        colRec.Add(nRec)
        colSrc.Add(sSource)
    End Sub

End Class

Option Explicit On

Imports System.IO
Imports VTBase80
Imports VTUtility80

Partial Friend Class CVotingSignals

  '**********************************************************************************
  'Description : Set the vote line of a timeframe: its signals with their records and
  '              the long/short scores of each DP record. The timeframe entry is made
  '              on first use; its tracks, filters, orders and stats are kept.
  'Parameters  : nNumRec      (i) number of DP records the scores cover
  '              lNumSignals  (i) number of signals in anSig/anRec
  'Returns     : NONE
  '**********************************************************************************
  Public Overrides Sub SetVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
              ByVal nNumRec As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, _
              ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    Dim tVotedSignals As TypeSignals = GetOrAddSignals(nPeriodicity, nCompression)

    With tVotedSignals
      .tVoteLine.Update(mbVotePassed, False, lNumSignals, anSig, anRec, 0)
      SetScores(tVotedSignals, nNumRec, anLongScore, anShortScore)
    End With
  End Sub

  '**********************************************************************************
  'Description : Set the vote line of a timeframe from arrays indexed by DP record
  '              (0 = no signal), for the records lStartRec to lStartRec + lNumRec - 1.
  'Returns     : NONE
  '**********************************************************************************
  Public Overrides Sub SetVoteLineRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
              ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, _
              ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    Dim tVotedSignals As TypeSignals = GetOrAddSignals(nPeriodicity, nCompression)

    With tVotedSignals
      If lNumRec > 0 And Not anSig Is Nothing Then
        .tVoteLine.Update(mbVotePassed, False, lStartRec, lNumRec, anSig, 0)
      Else
        .tVoteLine.Update(mbVotePassed, False, 0, CType(Nothing, Integer()), CType(Nothing, Integer()), 0)
      End If
      SetScores(tVotedSignals, lStartRec + lNumRec, anLongScore, anShortScore)
    End With
  End Sub

  ' The timeframe's signals, added empty (vote line named after this collection) when missing.
  Private Function GetOrAddSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As TypeSignals
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim tVotedSignals As TypeSignals
    Dim sKey As String = tPeriod.Key()

    If mcolSignals.ContainsKey(sKey) Then
      tVotedSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)
    Else
      tVotedSignals = New TypeSignals(nPeriodicity, nCompression)
      mcolSignals.Add(sKey, tVotedSignals)
    End If

    With tVotedSignals.tVoteLine
      If .colDynamicStats Is Nothing Then
        .sSystem = msUniqueId
        .nPeriodicity = tPeriod.Periodicity
        .nCompression = tPeriod.Compression
        .nDataPeriodicity = tPeriod.Periodicity
        .nDataCompression = tPeriod.Compression
        .colDynamicStats = New Dictionary(Of Date, TypeSysStats)
      End If
    End With
    Return tVotedSignals
  End Function

  ' The scores are kept per DP record; records the caller gives no score for are 0.
  Private Shared Sub SetScores(ByVal tVotedSignals As TypeSignals, ByVal nNumRec As Integer, _
              ByVal anLongScore() As Short, ByVal anShortScore() As Short)
    If nNumRec < 0 Then nNumRec = 0
    With tVotedSignals
      ReDim .anLongScore(nNumRec - 1)
      ReDim .anShortScore(nNumRec - 1)
      If Not anLongScore Is Nothing Then
        System.Array.Copy(anLongScore, .anLongScore, Math.Min(nNumRec, anLongScore.Length))
      End If
      If Not anShortScore Is Nothing Then
        System.Array.Copy(anShortScore, .anShortScore, Math.Min(nNumRec, anShortScore.Length))
      End If
    End With
  End Sub

  Partial Private Class TypeSignals

    '**********************************************************************************
    'Description : Read the class data written by ToBinary with the same flags
    'Parameters  : oBin           (i) the binary reader where the data is stored
    'Returns     : nothing
    '**********************************************************************************
    Public Sub FromBinary(ByVal oBin As BinaryReader, ByVal bVoteLine As Boolean, _
          ByVal bSystemTracks As Boolean, ByVal bVotedFilter As Boolean, _
          ByVal bFilterTracks As Boolean, ByVal bScores As Boolean)
      Dim nI As Integer

      'The periodicity
      nPeriodicity = CType(oBin.ReadInt16(), enuPeriodicity)
      nCompression = oBin.ReadInt16()

      'The voteline
      If bVoteLine Then
        tVoteLine = New TypeTrack(oBin)

        'The sources
        nNumSources = oBin.ReadInt32()
        ReDim asSources(nNumSources - 1)
        For nI = 0 To nNumSources - 1
          asSources(nI) = VTDataStoreAPI80.CResultsMgr.StringFromBinary(oBin)
        Next nI

        'The orders
        nNumOrders = oBin.ReadInt32()
        ReDim aoOrders(nNumOrders - 1)
        For nI = 0 To nNumOrders - 1
          aoOrders(nI) = New COrderStrategy
          aoOrders(nI).FromBinary(oBin)
        Next nI

        'The tracks
        If bSystemTracks Then
          nNumTracks = oBin.ReadInt16()
          ReDim atTracks(nNumTracks - 1)
          For nI = 0 To nNumTracks - 1
            atTracks(nI) = New TypeTrack(oBin)
          Next nI
        End If
      End If

      'The voted filter
      If bVotedFilter Then
        tVotedFilter = New TypeFilter(oBin)

        'The filters themselfs
        If bFilterTracks Then
          nNumFilters = oBin.ReadInt16()
          ReDim atFilters(nNumFilters - 1)
          For nI = 0 To nNumFilters - 1
            atFilters(nI) = New TypeFilter(oBin)
          Next nI
        End If
      End If

      'The scores
      If bScores Then
        ReDim anLongScore(oBin.ReadInt32() - 1)
        For nI = 0 To anLongScore.Length - 1
          anLongScore(nI) = oBin.ReadInt16()
        Next nI
        ReDim anShortScore(oBin.ReadInt32() - 1)
        For nI = 0 To anShortScore.Length - 1
          anShortScore(nI) = oBin.ReadInt16()
        Next nI
      End If
    End Sub

    '**********************************************************************************
    'Description : Copy this timeframe's signals into another (new) TypeSignals. The
    '              tick count and the stats always go; the vote line with its scores,
    '              sources and orders with bVote, the tracks with bTracks and the
    '              filters with bFilter. Arrays are copied, not shared.
    '**********************************************************************************
    Public Sub CopyTo(ByVal tDest As TypeSignals, ByVal bTracks As Boolean, ByVal bVote As Boolean, ByVal bFilter As Boolean)
      Dim nI As Integer

      tDest.nPeriodicity = nPeriodicity
      tDest.nCompression = nCompression
      tDest.nTickCount = nTickCount
      tDest.tStats = tStats

      If bVote Then
        If tVoteLine.colDynamicStats IsNot Nothing Then tVoteLine.CopyTo(tDest.tVoteLine)
        If anLongScore IsNot Nothing Then tDest.anLongScore = DirectCast(anLongScore.Clone(), Short())
        If anShortScore IsNot Nothing Then tDest.anShortScore = DirectCast(anShortScore.Clone(), Short())
        tDest.nNumSources = nNumSources
        If asSources IsNot Nothing Then tDest.asSources = DirectCast(asSources.Clone(), String())
        tDest.nNumOrders = nNumOrders
        If aoOrders IsNot Nothing Then tDest.aoOrders = DirectCast(aoOrders.Clone(), COrderStrategy())
      End If

      If bTracks Then
        tDest.nNumTracks = nNumTracks
        ReDim tDest.atTracks(nNumTracks - 1)
        For nI = 0 To nNumTracks - 1
          atTracks(nI).CopyTo(tDest.atTracks(nI))
          tDest.atTracks(nI).bForced = atTracks(nI).bForced
        Next nI
      End If

      If bFilter Then
        tDest.tVotedFilter = CopyFilter(tVotedFilter)
        tDest.nNumFilters = nNumFilters
        ReDim tDest.atFilters(nNumFilters - 1)
        For nI = 0 To nNumFilters - 1
          tDest.atFilters(nI) = CopyFilter(atFilters(nI))
        Next nI
      End If
    End Sub

    Private Shared Function CopyFilter(ByVal tFilter As TypeFilter) As TypeFilter
      If tFilter.abLongs Is Nothing Then Return tFilter
      Return New TypeFilter(tFilter.sName, tFilter.sShortName, tFilter.nNumRec, tFilter.abLongs, tFilter.abShorts)
    End Function

  End Class

End Class

Option Explicit On

Imports System.IO
Imports VTBase80
Imports VTUtility80
Imports VTVotingEngine80.modVoteEngine
Imports VTDataStoreAPI80.CResultsMgr
Imports VTReportingEngine80
Imports VTUtility80.modUtilityMain
Imports VCheck.modLocalize
Imports VTUtility80.modProperties
Imports VTBase80.modMain
Imports VTUtility80.modUtility
Imports VTStops80

Partial Friend Class CVotingSignals
  Inherits CVotingSignalsBase
  Implements IComparable

  ''' <summary>
  ''' Holds, for one symbol, a TypeSignals per timeframe, child signal objects forming a tree, and
  ''' cached aligned signals. SIG_NONETRIGGERED marks stats with no triggered signal; CopyTo
  ''' treats it like 0.
  ''' </summary>
  Private Const SIG_NONETRIGGERED As Integer = 8
  Private Const SIG_TRADING_LONG As Integer = 16384
  Private Const SIG_TRADING_SHORT As Integer = 32768

  Private msSymbol As String
  Private msCountry As String
  Private msExchange As String
  Private mnSymbolType As enuSymbolType
  Private mbVotePassed As Boolean
  Private msUniqueId As String
  Private mbHasTracks As Boolean
  Private mbHasVote As Boolean
  Private mbHasFilters As Boolean
  ''' <summary>
  ''' Child signal objects. Merge, CompareTo and GetSignalsEx all walk this array by index.
  ''' </summary>
  Private maoTree() As CVotingSignalsBase
  ''' <summary>
  ''' Keyed by CPeriod.Key() and holding TypeSignals. TypeSignals is a class, so changes made
  ''' through DirectCast reach the stored object.
  ''' </summary>
  Private mcolSignals As System.Collections.SortedList
  ''' <summary>
  ''' Keyed by PCKey. It is not read or written by FromBinary and not copied by CopyTo.
  ''' </summary>
  Private mcolAlignSignals As SortedDictionary(Of String, CVotingSignalsBase)
  Private mdLastBackTestDate As Date
  Private moDPLastBackTest As CNSDPBase

  '**********************************************************************************
  'Description : Constructor
  'Parameters  : oBinReader (i) binary reader instance to read from
  'Returns     : nothing
  '**********************************************************************************
  Public Sub New(ByVal oBinReader As BinaryReader)
    ' FromBinary replaces mcolSignals with a list of the stored capacity.
    mcolSignals = New SortedList
    FromBinary(oBinReader)
    ' Created after FromBinary, because reading never fills the aligned cache.
    mcolAlignSignals = New SortedDictionary(Of String, CVotingSignalsBase)
  End Sub

  '**********************************************************************************
  'Description : Constructor
  'Parameters  : sUniqueId             (i) unique id of this signal collection
  '              bHasVote              (i) the collection has a vote line
  '              bHasTracks            (i) the collection has tracks
  '              bHasFilters           (i) the collection has filters
  '              nNumConnectingSignals (i) number of connecting signals
  'Returns     : nothing
  '**********************************************************************************
  Public Sub New(ByVal sUniqueId As String, ByVal bHasVote As Boolean, ByVal bHasTracks As Boolean, _
                 ByVal bHasFilters As Boolean, ByVal nNumConnectingSignals As Integer)
    mcolSignals = New SortedList
    msUniqueId = sUniqueId
    mbHasVote = bHasVote
    mbHasTracks = bHasTracks
    mbHasFilters = bHasFilters
    mbVotePassed = True
    ' Creates nNumConnectingSignals empty slots, to be filled through ChildSignals. With 0 the
    ' array is empty.
    ReDim maoTree(nNumConnectingSignals - 1)
    mcolAlignSignals = New SortedDictionary(Of String, CVotingSignalsBase)
  End Sub

  '**********************************************************************************
  'Description : The symbol code for which the signal is being generated
  'Parameters  : New assignment
  'Returns     : sSymbol the symbol name
  '**********************************************************************************
  Public Overrides ReadOnly Property Symbol() As String
    Get
      Symbol = msSymbol
    End Get
  End Property
  Public Overrides Sub SetSymbol(ByVal sSymbol As String)
    msSymbol = sSymbol
  End Sub

  '**********************************************************************************
  'Description : The country code for which the signal is being generated
  'Parameters  : New assignment
  'Returns     : sCountry the country name
  '**********************************************************************************
  Public Overrides ReadOnly Property Country() As String
    Get
      Country = msCountry
    End Get
  End Property
  Public Overrides Sub SetCountry(ByVal sCountry As String)
    msCountry = sCountry
  End Sub

  '**********************************************************************************
  'Description : The exchange code for which the signal is being generated
  'Parameters  : New assignment
  'Returns     : sExchange the exchange name
  '**********************************************************************************
  Public Overrides ReadOnly Property Exchange() As String
    Get
      Exchange = msExchange
    End Get
  End Property
  Public Overrides Sub SetExchange(ByVal sExchange As String)
    msExchange = sExchange
  End Sub

  '**********************************************************************************
  'Description : The symbol type
  'Parameters  : New assignment
  'Returns     : enuSymbolType enumeration
  '**********************************************************************************
  Public Overrides ReadOnly Property SymbolType() As enuSymbolType
    Get
      SymbolType = mnSymbolType
    End Get
  End Property
  Public Overrides Sub SetSymbolType(ByVal nSymbolType As enuSymbolType)
    mnSymbolType = nSymbolType
  End Sub

  '**********************************************************************************
  'Description : Return sold ticks value
  'comment     : for this implementation we accept only one tick value for the live 
  '              simulation this also is an independent variable
  '**********************************************************************************
  Default Public Overrides Property TickCount(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Get
      ' Returns 0 when the timeframe has no entry.
      Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
      Dim tVoteSignal As TypeSignals

      Dim sKey As String = tPeriod.Key()

      If mcolSignals.ContainsKey(sKey) Then
        tVoteSignal = DirectCast(mcolSignals.Item(sKey), TypeSignals)
        Return tVoteSignal.nTickCount
      End If
    End Get
    Set(ByVal nTickCount As Integer)
      Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
      Dim tVoteSignal As TypeSignals

      Dim sKey As String = tPeriod.Key()

      If mcolSignals.ContainsKey(sKey) Then
        tVoteSignal = DirectCast(mcolSignals.Item(sKey), TypeSignals)
        ' The write reaches the stored object because TypeSignals is a class. When the timeframe
        ' is absent, the value is dropped.
        tVoteSignal.nTickCount = nTickCount
      End If
    End Set
  End Property

  '**********************************************************************************
  'Description : Return the number of tracks
  '**********************************************************************************
  Public Overrides Function NumTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Dim nI As Integer
    Dim nNumTracks As Short
    Dim tSignalsOfInterest As TypeSignals

    ' Tracks are counted across every entry whose timeframe is equal to or coarser than the one
    ' asked for. TrackSignals, TrackSignalsRange, TrackStatistics, CalcTrackStatistics and
    ' SetTrackStatistics index the same flattened list.
    For nI = 0 To (mcolSignals.Count - 1)
      tSignalsOfInterest = DirectCast(mcolSignals.GetByIndex(nI), TypeSignals)
      If CInt(tSignalsOfInterest.nPeriodicity) > CInt(nPeriodicity) Or _
      (tSignalsOfInterest.nPeriodicity = nPeriodicity And _
      tSignalsOfInterest.nCompression >= nCompression) Then

        nNumTracks = CShort(nNumTracks + tSignalsOfInterest.nNumTracks)
      End If
    Next nI
    Return nNumTracks
  End Function

  '**********************************************************************************
  'Description : Return the signals for the indicated track
  'Returns     : the number of signals of the track
  '**********************************************************************************
  Public Overrides Function TrackSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
          ByVal nIndex As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, _
          ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, _
          ByRef nSystemCompression As Short, ByRef anSig() As Integer, _
          ByRef anRec() As Integer, ByRef lColor As Integer) As Integer
    Dim nI As Integer
    Dim tSignalsOfInterest As TypeSignals
    Dim nTempIndex As Integer

    For nI = 0 To (mcolSignals.Count - 1)
      tSignalsOfInterest = DirectCast(mcolSignals.GetByIndex(nI), TypeSignals)
      If CInt(tSignalsOfInterest.nPeriodicity) > CInt(nPeriodicity) Or _
      (tSignalsOfInterest.nPeriodicity = nPeriodicity And _
      tSignalsOfInterest.nCompression >= nCompression) Then

        ' Entries are walked in mcolSignals key order, subtracting each entry's track count.
        ' Example: counts 3 and 2 with nIndex 4 give track 1 of the second entry.
        nTempIndex = nIndex - tSignalsOfInterest.nNumTracks
        If nTempIndex < 0 Then
          With tSignalsOfInterest
            sSystemName = .atTracks(nIndex).sSystem
            bPassed = .atTracks(nIndex).bPassed
            bForced = .atTracks(nIndex).bForced
            nSystemPeriodicity = .atTracks(nIndex).nPeriodicity
            nSystemCompression = .atTracks(nIndex).nCompression
            anSig = .atTracks(nIndex).anSig
            anRec = .atTracks(nIndex).anRec
            lColor = .atTracks(nIndex).nColor
            ' Returns 0 when nIndex is past the flattened count. The arrays handed back are the
            ' stored ones, not copies.
            TrackSignals = .atTracks(nIndex).nNumSignals
          End With

          Exit For
        Else
          nIndex = nTempIndex
        End If
      End If
    Next nI
  End Function

  '**********************************************************************************
  'Description : Return the signals for the indicated track and specified data range
  'Returns     : the number of DP records
  '**********************************************************************************
  Public Overrides Function TrackSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
          ByVal nIndex As Integer, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
          ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, _
          ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, _
          ByRef anSig() As Integer, ByRef lColor As Integer) As Integer
    Dim nI As Integer
    Dim tSignalsOfInterest As TypeSignals
    Dim nTempIndex As Integer

    For nI = 0 To (mcolSignals.Count - 1)
      tSignalsOfInterest = DirectCast(mcolSignals.GetByIndex(nI), TypeSignals)
      If CInt(tSignalsOfInterest.nPeriodicity) > CInt(nPeriodicity) Or _
      (tSignalsOfInterest.nPeriodicity = nPeriodicity And _
      tSignalsOfInterest.nCompression >= nCompression) Then

        nTempIndex = nIndex - tSignalsOfInterest.nNumTracks
        If nTempIndex < 0 Then
          With tSignalsOfInterest
            sSystemName = .atTracks(nIndex).sSystem
            bPassed = .atTracks(nIndex).bPassed
            bForced = .atTracks(nIndex).bForced
            nSystemPeriodicity = .atTracks(nIndex).nPeriodicity
            nSystemCompression = .atTracks(nIndex).nCompression
            lColor = .atTracks(nIndex).nColor
            ' Same flattened index as TrackSignals. Returns 0 when nIndex is out of range.
            Return tSignalsOfInterest.atTracks(nIndex).GetSignalsRange(nStartRec, nNumRec, anSig)
          End With
        Else
          nIndex = nTempIndex
        End If
      End If
    Next nI
  End Function

  '**********************************************************************************
  'Description : Return the data timeframe for the indicated track
  '**********************************************************************************
  Public Function TrackSignalsDataTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer) As CPeriod
    ' Unlike TrackSignals, nIndex is local to this one timeframe. The requested timeframe is
    ' returned when the index or the timeframe is missing.
    Dim tDataPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim tVoteSignal As TypeSignals

    Dim sKey As String = tDataPeriod.Key()

    If mcolSignals.ContainsKey(sKey) Then
      tVoteSignal = DirectCast(mcolSignals.Item(sKey), TypeSignals)
      If nIndex < tVoteSignal.nNumTracks Then
        With tDataPeriod
          .Periodicity = tVoteSignal.atTracks(nIndex).nDataPeriodicity
          .Compression = tVoteSignal.atTracks(nIndex).nDataCompression
        End With
      End If
    End If
    Return tDataPeriod
  End Function

  '**********************************************************************************
  'Description : Property returns TRUE if the voted signals is passing
  '**********************************************************************************
  Public Overrides Property VotedPassed() As Boolean
    Get
      VotedPassed = mbVotePassed
    End Get
    Set(ByVal bPassed As Boolean)
      mbVotePassed = bPassed
    End Set
  End Property

  '**********************************************************************************
  'Description : the number of voted signals
  'Parameters  : nPeriodicity the periodicity to return signals for
  '              nCompression the compression to return signals for
  '**********************************************************************************
  Public Overrides Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Dim tVoteSignal As TypeSignals
    Dim nNumRec As Integer

    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim sKey As String = tPeriod.Key()

    If mcolSignals.ContainsKey(sKey) Then
      tVoteSignal = DirectCast(mcolSignals.Item(sKey), TypeSignals)
      nNumRec = tVoteSignal.tVoteLine.nNumSignals
    End If
    Return nNumRec
  End Function

  '**********************************************************************************
  'Description : Return the voted signals
  'Parameters  : nPeriodicity the periodicity to return signals for
  '              nCompression the compression to return signals for
  '**********************************************************************************
  Public Overrides Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                  ByRef anSig() As Integer, ByRef anRec() As Integer, _
                  ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    Dim tVoteSignal As TypeSignals
    Dim nNumRec As Integer

    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim sKey As String = tPeriod.Key()

    If mcolSignals.ContainsKey(sKey) Then
      tVoteSignal = DirectCast(mcolSignals.Item(sKey), TypeSignals)
      With tVoteSignal
        ' These arrays are the stored ones, so changing them changes this object.
        anSig = .tVoteLine.anSig
        anRec = .tVoteLine.anRec
        anLongScore = .anLongScore
        anShortScore = .anShortScore
        nNumRec = .tVoteLine.nNumSignals
      End With
    End If
    Return nNumRec
  End Function

  '**********************************************************************************
  'Description : Return the voted signals for the specified sub-range
  'Parameters  : nPeriodicity the periodicity to return signals for
  '              nCompression the compression to return signals for
  'Returns     : the number of DP records returned
  '**********************************************************************************
  Public Overrides Function VotedSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                  ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                  ByRef anSig() As Integer, ByRef anLongScore() As Short, _
                  ByRef anShortScore() As Short) As Integer
    ' Returns 0 when the timeframe is absent.
    Dim tVotedSigs As TypeSignals

    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim sKey As String = tPeriod.Key()

    If mcolSignals.ContainsKey(sKey) Then
      tVotedSigs = DirectCast(mcolSignals.Item(sKey), TypeSignals)
      Return tVotedSigs.GetSignalsRange(nStartRec, nNumRec, anSig, anLongScore, anShortScore)
    End If
  End Function

  '**********************************************************************************
  'Description : Return the voted signals sources
  'Parameters  : nPeriodicity the periodicity to return signals for
  '              nCompression the compression to return signals for
  '              asSource returns the array of voted sources
  '**********************************************************************************
  Public Overrides Function VotedSignalsSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                  ByRef asSource() As String) As Integer
    Dim tVotedSigs As TypeSignals

    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim sKey As String = tPeriod.Key()

    If mcolSignals.ContainsKey(sKey) Then
      tVotedSigs = DirectCast(mcolSignals.Item(sKey), TypeSignals)
      ' Returns 0 and leaves asSource unchanged when the timeframe is absent.
      asSource = tVotedSigs.asSources
      Return tVotedSigs.nNumSources
    End If
  End Function

  '**********************************************************************************
  'Description : Return the data timeframe for the vote line
  '**********************************************************************************
  Public Function VotedSignalsDataTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CPeriod
    Dim tDataPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim tVoteSignal As TypeSignals

    Dim sKey As String = tDataPeriod.Key()
    If mcolSignals.ContainsKey(sKey) Then
      tVoteSignal = DirectCast(mcolSignals.Item(sKey), TypeSignals)
      ' The vote line's data timeframe is whatever its last conversion set.
      tDataPeriod.Compression = tVoteSignal.tVoteLine.nDataCompression
      tDataPeriod.Periodicity = tVoteSignal.tVoteLine.nDataPeriodicity
    End If
    Return tDataPeriod
  End Function

  '**********************************************************************************
  'Description : Set the sources of the voted signals
  'Parameters  : nPeriodicity the periodicity to set information for
  '              nCompression the compression to set information for
  'Returns     : NONE
  '**********************************************************************************
  Public Overrides Sub SetVoteLineSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
              ByVal nNumSignalsSource As Integer, ByRef asSource() As String)
    Dim tVoteSignal As TypeSignals

    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim sKey As String = tPeriod.Key()

    If Not mcolSignals.ContainsKey(sKey) Then Exit Sub

    tVoteSignal = DirectCast(mcolSignals.Item(sKey), TypeSignals)

    ' The number of sources copied is capped at the vote line's signal count.
    tVoteSignal.SetSignalsSource(asSource, nNumSignalsSource)
  End Sub

  '**********************************************************************************
  'Description : Add the signals of a system as a track or update the existing track
  'Parameters  : sSystem the name of the system
  '              nPeriodicity the periodicity of the track
  '              nCompression the compression of the track
  'Returns     : NONE
  '**********************************************************************************
  Public Overrides Sub AddSystem(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
              ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, _
              ByVal nColor As Integer, ByVal nNumSignals As Integer, ByRef anSig() As Integer, _
              ByRef anRec() As Integer)
    ' Creates the timeframe entry on first use. A track is matched by system name, periodicity
    ' and compression; a new one is appended, an existing one updated.
    Dim nIndex As Integer
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim tTrack As TypeTrack
    Dim tVotedSignals As TypeSignals

    Dim sKey As String = tPeriod.Key()
    If mcolSignals.ContainsKey(sKey) Then
      tVotedSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)
    Else
      tVotedSignals = New TypeSignals(nPeriodicity, nCompression)
      mcolSignals.Add(sKey, tVotedSignals)
    End If

    nIndex = tVotedSignals.FindTrack(sSystem, nPeriodicity, nCompression)
    If nIndex < 0 Then
      With tVotedSignals
        .nNumTracks = CShort(.nNumTracks + 1)
        ' ReDim Preserve keeps the existing tracks, so track indexes stay stable.
        ReDim Preserve .atTracks(.nNumTracks - 1)
        tTrack = New TypeTrack(sSystem, bPassed, bForced, _
          tPeriod.Periodicity, tPeriod.Compression, _
          nNumSignals, anSig, anRec, nColor)
        .atTracks(.nNumTracks - 1) = tTrack
      End With
    Else
      ' Called through the array element, so the TypeTrack structure is changed in place. A
      ' local copy would lose the update.
      tVotedSignals.atTracks(nIndex).Update(bPassed, bForced, nNumSignals, anSig, anRec, nColor)
    End If
  End Sub

  '**********************************************************************************
  'Description : Add the signals of a system for the specified data range as a track
  '              or update the existing track
  'Parameters  : sSystem the name of the system
  '              nPeriodicity the periodicity of the track
  '              nCompression the compression of the track
  '              nStartRec the starting record
  '              nNumRec the number of records to process
  'Returns     : NONE
  '**********************************************************************************
  Public Overrides Sub AddSystemRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
              ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, _
              ByVal nColor As Integer, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
              ByRef anSig() As Integer)
    ' Same matching as AddSystem. The signals are taken from a dense record-indexed array.
    Dim nIndex As Integer
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim tTrack As TypeTrack
    Dim tVotedSignals As TypeSignals

    Dim sKey As String = tPeriod.Key()
    If mcolSignals.ContainsKey(sKey) Then
      tVotedSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)
    Else
      tVotedSignals = New TypeSignals(nPeriodicity, nCompression)
      mcolSignals.Add(sKey, tVotedSignals)
    End If

    nIndex = tVotedSignals.FindTrack(sSystem, nPeriodicity, nCompression)
    If nIndex < 0 Then
      With tVotedSignals
        .nNumTracks = CShort(.nNumTracks + 1)
        ReDim Preserve .atTracks(.nNumTracks - 1)
        tTrack = New TypeTrack(sSystem, bPassed, bForced, _
          tPeriod.Periodicity, tPeriod.Compression, _
          nStartRec, nNumRec, anSig, nColor)
        .atTracks(.nNumTracks - 1) = tTrack
      End With
    Else
      tVotedSignals.atTracks(nIndex).Update(bPassed, bForced, nStartRec, nNumRec, anSig, nColor)
    End If
  End Sub

  '**********************************************************************************
  'Description : Set the value of bPassed and Forced for from the selected system
  '**********************************************************************************  
  Public Overrides Sub UpdateTrackIndex(ByVal nPeriodicity As enuPeriodicity, _
                   ByVal nCompression As Short, ByVal sSystem As String, _
                   ByVal nIndex As Integer, ByVal bPassed As Boolean, ByVal bForced As Boolean)
    Dim nSysIndex As Integer
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim sKey As String = tPeriod.Key()
    Dim tVotedSignals As TypeSignals
    Dim tBlock As TypeTrack

    If Not mcolSignals.ContainsKey(sKey) Then Exit Sub

    tVotedSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)

    ' nIndex is the target slot in this timeframe's own track array.
    If nIndex >= tVotedSignals.nNumTracks Then Exit Sub

    nSysIndex = tVotedSignals.FindTrack(sSystem, nPeriodicity, nCompression)
    If nSysIndex < 0 Then Exit Sub

    tVotedSignals.atTracks(nSysIndex).bPassed = bPassed
    tVotedSignals.atTracks(nSysIndex).bForced = bForced
    ' Swaps the matched system into slot nIndex, so the caller decides the track order.
    tBlock = tVotedSignals.atTracks(nIndex)
    tVotedSignals.atTracks(nIndex) = tVotedSignals.atTracks(nSysIndex)
    tVotedSignals.atTracks(nSysIndex) = tBlock
  End Sub

  '**********************************************************************************
  'Description : Delete all tracks of the periodicity and compression
  '**********************************************************************************
  Public Overrides Sub ClearTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim sKey As String = tPeriod.Key()
    Dim tVotedSignals As TypeSignals

    If Not mcolSignals.ContainsKey(sKey) Then Exit Sub

    tVotedSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)

    With tVotedSignals
      .nNumTracks = 0
      ' ReDim to -1 leaves an empty array, not Nothing.
      ReDim .atTracks(-1)
    End With
  End Sub

  '**********************************************************************************
  'Description : Delete all filters of the periodicity and compression
  '**********************************************************************************
  Public Overrides Sub ClearFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim sKey As String = tPeriod.Key()
    Dim tVotedSignals As TypeSignals

    If Not mcolSignals.ContainsKey(sKey) Then Exit Sub

    tVotedSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)

    With tVotedSignals
      ' Clears the filter tracks and the voted filter to empty arrays.
      .nNumFilters = 0
      .tVotedFilter.nNumRec = 0
      ReDim .tVotedFilter.abLongs(-1)
      ReDim .tVotedFilter.abShorts(-1)
      ReDim .atFilters(-1)
    End With
  End Sub

  '**********************************************************************************
  'Description : Returns the voted filter arrays
  'Parameters  : nPeriodicity the periodicity to return information about
  '              nCompression the compression to return information about
  '              abLong returns the array of long filters
  '              abShort returns the array of short filters
  'Returns     : the number of records of the voted filter
  '**********************************************************************************
  Public Overrides Function VotedFilter(ByVal nPeriodicity As enuPeriodicity, _
            ByVal nCompression As Short, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim tVotedSignals As TypeSignals

    Dim sKey As String = tPeriod.Key()

    If mcolSignals.ContainsKey(sKey) Then
      tVotedSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)
      ' A filter never created has Nothing arrays. ClearFilters leaves empty ones, which pass
      ' this test.
      If tVotedSignals.tVotedFilter.abLongs Is Nothing Then
        Return 0
      Else
        abLong = tVotedSignals.tVotedFilter.abLongs
        abShort = tVotedSignals.tVotedFilter.abShorts
        Return tVotedSignals.tVotedFilter.nNumRec
      End If
    Else
      Return Nothing
    End If
  End Function

  '**********************************************************************************
  'Description : Returns the indicated filter
  '**********************************************************************************
  Public Overrides Function TrackFilter(ByVal nPeriodicity As enuPeriodicity, _
              ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sFilterName As String, _
              ByRef sShortFilterName As String, ByRef abLongs() As Boolean, _
              ByRef abShorts() As Boolean) As Integer
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim tVotedSignals As TypeSignals

    Dim sKey As String = tPeriod.Key()

    If mcolSignals.ContainsKey(sKey) Then
      tVotedSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)
      ' Returns 0 when nIndex is past the filter count or the timeframe is absent.
      If nIndex >= tVotedSignals.nNumFilters Then
        Return 0
      Else
        With tVotedSignals
          sFilterName = .atFilters(nIndex).sName
          sShortFilterName = .atFilters(nIndex).sShortName
          abLongs = .atFilters(nIndex).abLongs
          abShorts = .atFilters(nIndex).abShorts
          Return .atFilters(nIndex).nNumRec
        End With
      End If
    End If
  End Function

  '**********************************************************************************
  'Description : Returns the number of filters
  '**********************************************************************************
  Public Overrides Function NumFilters(ByVal nPeriodicity As enuPeriodicity, _
    ByVal nCompression As Short) As Integer

    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim tVoteSignal As TypeSignals
    Dim sKey As String = tPeriod.Key()

    If mcolSignals.ContainsKey(sKey) Then
      tVoteSignal = DirectCast(mcolSignals.Item(sKey), TypeSignals)
      Return tVoteSignal.nNumFilters
    End If
  End Function

  '**********************************************************************************
  'Description : Set the orders in the CVotedSignals object 
  '**********************************************************************************
  Public Overrides Sub SetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                      ByVal nNumOrders As Integer, ByRef aoOrders() As COrderStrategy)
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim tVoteSignals As TypeSignals

    Dim sKey As String = tPeriod.Key()

    If mcolSignals.ContainsKey(sKey) Then
      tVoteSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)
      ' With nNumOrders 0 the array is empty. Only the references in the array are copied.
      ReDim tVoteSignals.aoOrders(nNumOrders - 1)
      tVoteSignals.nNumOrders = nNumOrders
      System.Array.Copy(aoOrders, tVoteSignals.aoOrders, nNumOrders)
    End If
  End Sub

  '**********************************************************************************
  'Description : Check Orders
  'Parameters  : nNumOrders, aoOrders, nPeriodicity, nCompression
  '**********************************************************************************
  Private Function CheckOrders(ByVal nNumOrders As Integer, ByVal aoOrders() As COrderStrategy, _
                      ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    Dim nI As Integer
    Dim bOpenPos As Boolean
    Dim tPeriod As CPeriod
    Dim tVoteSignals As TypeSignals
    Dim sKey As String

    For nI = 0 To nNumOrders - 1
      With aoOrders(nI)
        bOpenPos = False
        If nI = nNumOrders - 1 Then
          tPeriod = New CPeriod(nPeriodicity, nCompression)
          sKey = tPeriod.Key()

          If mcolSignals.ContainsKey(sKey) Then
            tVoteSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)
            If tVoteSignals.tVoteLine.nNumSignals > 0 Then
              bOpenPos = ((tVoteSignals.tVoteLine.anSig(tVoteSignals.tVoteLine.nNumSignals - 1) And 1048576) = 1048576)
            End If
          End If
        End If
        If .nEntryRec > 0 AndAlso bOpenPos Then
          If .nExitRec > 0 Then
          End If
          If .nSigExitRec > 0 Then
          End If
          If .nExitRec > 0 Then
          End If
        ElseIf .nEntryRec <= 0 AndAlso .nSigEntryRec > 0 Then
        End If
      End With
    Next nI
    Return True
  End Function

  '**********************************************************************************
  'Description : Get the orders in the CVotedSignals object 
  'Parameters  : nPeriodicity (i) the periodicity for which to get orders
  '              nCompression (i) the compression for which to get orders
  '              aoOrders     (io) the array of existing orders
  'Returns     : the number of orders returned
  '**********************************************************************************
  Public Overrides Function GetOrders(ByVal nPeriodicity As enuPeriodicity, _
        ByVal nCompression As Short, ByRef aoOrders() As COrderStrategy) As Integer
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim tVoteSignals As TypeSignals

    Dim sKey As String = tPeriod.Key()

    If mcolSignals.ContainsKey(sKey) Then
      tVoteSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)
      ' Returns the stored array. The count is returned separately.
      aoOrders = tVoteSignals.aoOrders
      Return tVoteSignals.nNumOrders
    End If
    Return 0
  End Function

  '**********************************************************************************
  'Description : Get the array of voted signal sources
  'Parameters  : nPeriodicity  (i) the periodicity for which to get the sources
  '              nCompression  (i) the compression for which to get the sources
  '              asSources     (io) the array of signal sources
  '**********************************************************************************
  Public Overrides Sub GetSignalSources(ByVal nPeriodicity As enuPeriodicity, _
              ByVal nCompression As Short, ByRef asSources() As String)
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim tVoteSignals As TypeSignals

    ' Always resets asSources, so an absent timeframe gives Nothing.
    asSources = Nothing
    Dim sKey As String = tPeriod.Key()

    If mcolSignals.ContainsKey(sKey) Then
      tVoteSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)
      asSources = tVoteSignals.asSources
    End If
  End Sub

  '**********************************************************************************
  'Description : save the order stategies
  'Parameters  : oDP the Dp object
  '              sProfileName name of the profile
  '              nPeriodicity the periodicity to return information about
  '              nCompression the compression to return information about
  '**********************************************************************************
  Public Overrides Sub SaveOrders(ByVal oDP As CNSDPBase, ByVal sProfileName As String, _
    ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
    ByRef tAnalyzeSettings As TypeAnalyzeSettings)
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim tVoteSignals As TypeSignals
    Dim tStrategy As COrderStrategy()
    Dim tStats As TSTATS
    Dim tAnalyzeSettingsTemp As TypeAnalyzeSettings
    Dim oOrgs As COrders

    'Find out if there is some strategies for this profile
    If mcolSignals.ContainsKey(tPeriod.Key()) Then
      tVoteSignals = DirectCast(mcolSignals.Item(tPeriod.Key()), TypeSignals)
      tStrategy = tVoteSignals.aoOrders
      tStats = tVoteSignals.tStats
      '... strategy available
      If Not (tStrategy Is Nothing) Then
        If goGlobals.Mode = enuMode.GAME_MODE Then
          goProcess.ProcessMajor = TL("Saving orders for symbol.")
        Else
          goProcess.ProcessMajor = TL("Saving orders for: %1", msSymbol)
        End If

        ' Saves only when an order array exists. An empty one is still passed on.
        oOrgs = New COrders
        oOrgs.Initialize(msUniqueId, msSymbol, msCountry, msExchange, _
              mnSymbolType, nPeriodicity, nCompression, tAnalyzeSettingsTemp)
        oOrgs.SaveOrders(oDP, tStrategy, tStats, tAnalyzeSettings)

        oOrgs.Dispose()
        goProcess.ProcessMajor = ""
      End If
    End If
  End Sub

  '**********************************************************************************
  'Description : Returns the number of orders
  'Parameters  : nPeriodicity (i) the periodicity to return information about
  '              nCompression (i) the compression to return information about
  'Returns     : number of orders
  '**********************************************************************************
  Public Overrides Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim tVoteSignals As TypeSignals

    Dim sKey As String = tPeriod.Key()

    If mcolSignals.ContainsKey(sKey) Then
      tVoteSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)
      Return tVoteSignals.nNumOrders
    End If
    Return 0
  End Function

  '**********************************************************************************
  'Description : The vote line stats
  'Parameters  : nPeriodicity the periodicity to return information about
  '              nCompression the compression to return information about
  '**********************************************************************************
  Public Overrides Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef t_Stats As TSTATS)
    Dim tStatsNothing As TSTATS
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim tVoteSignals As TypeSignals

    Dim sKey As String = tPeriod.Key()

    If mcolSignals.ContainsKey(sKey) Then
      tVoteSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)
      t_Stats = tVoteSignals.tStats
    Else
      ' An absent timeframe gives zeroed stats marked SIG_NONETRIGGERED.
      t_Stats = tStatsNothing
      t_Stats.sig = SIG_NONETRIGGERED
    End If
  End Sub

  '**********************************************************************************
  'Description : Calculate the signal stats for the voted signals
  'Parameters  : oDP object of type base DP
  '              nPeriodicity the periodicity to return information about
  '              nCompression the compression to return information about
  '              dDate date of interest
  '              bAllStrategies if true the stats reflect the signals as opposed to
  '                the information about virtual orders
  '**********************************************************************************
  Public Overrides Sub SignalStatistics(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                                    ByVal dDate As Date, ByVal bAllStrategies As Boolean, ByRef tStats As TSTATS)
    Dim tEmptyStats As TSTATS
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim tVoteSignals As TypeSignals

    Dim sKey As String = tPeriod.Key()

    If mcolSignals.ContainsKey(sKey) Then
      tVoteSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)

      ' Stats are reset only when the timeframe exists. Otherwise the caller's tStats is left
      ' unchanged.
      tStats = tEmptyStats
      tVoteSignals.CalcSignalStats(oDP, oDP.FindRecordByDate(dDate), bAllStrategies, tStats)
    End If

  End Sub

  '**********************************************************************************
  'Description : Track stats
  '***********************************************************************************
  Public Overrides Sub TrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
        ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef t_Stats As TypeSysStats)
    Dim nI As Integer
    Dim tSignalsOfInterest As TypeSignals
    Dim tEmpty As TypeSysStats

    ' Returns empty stats when nIndex is past the flattened track count.
    t_Stats = tEmpty

    For nI = 0 To (mcolSignals.Count - 1)
      tSignalsOfInterest = DirectCast(mcolSignals.GetByIndex(nI), TypeSignals)
      If CInt(tSignalsOfInterest.nPeriodicity) > CInt(nPeriodicity) Or _
      (tSignalsOfInterest.nPeriodicity = nPeriodicity And _
      tSignalsOfInterest.nCompression >= nCompression) Then

        If nIndex - tSignalsOfInterest.nNumTracks < 0 Then
          With tSignalsOfInterest
            ' Stats stored for dBTEndDate win. The track's current stats are the fallback.
            If Not .atTracks(nIndex).colDynamicStats.TryGetValue(dBTEndDate, t_Stats) Then
              t_Stats = .atTracks(nIndex).tStats
            End If
          End With

          Exit For
        Else
          nIndex = nIndex - tSignalsOfInterest.nNumTracks
        End If
      End If
    Next nI
  End Sub

  '**********************************************************************************
  'Description : Rename signals tracks
  '**********************************************************************************
  Friend Sub RenameTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSuffix As String)
    Dim nI As Integer
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim sKey As String = tPeriod.Key()
    Dim tVotedSignals As TypeSignals

    If Not mcolSignals.ContainsKey(sKey) Then Exit Sub

    tVotedSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)

    With tVotedSignals
      For nI = 0 To .nNumTracks - 1
        ' Each call appends the suffix again.
        .atTracks(nI).sSystem = .atTracks(nI).sSystem & " " & sSuffix
      Next nI
    End With
  End Sub

  '**********************************************************************************
  'Description : Rename signals filters
  '**********************************************************************************
  Friend Sub RenameFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSuffix As String)
    Dim nI As Integer
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim sKey As String = tPeriod.Key()
    Dim tVotedSignals As TypeSignals

    If Not mcolSignals.ContainsKey(sKey) Then Exit Sub

    tVotedSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)

    With tVotedSignals
      For nI = 0 To .nNumFilters - 1
        .atFilters(nI).sName = .atFilters(nI).sName & " " & sSuffix
        .atFilters(nI).sShortName = .atFilters(nI).sShortName & " " & sSuffix
      Next nI
    End With
  End Sub

  '**********************************************************************************
  'Description : Calculate the profit statistics for the voted signals
  'Parameters  : nPeriodicity the periodicity to return information about
  '              nCompression the compression to return information about
  '              nRec record for which to calculate the stats
  '              nBegBT begin data of backtest in the DP
  '              nLenBT length of backtest in the DP
  '              nBegFT begin data of forward test in the DP
  '              nLenFT length of forward test in the DP
  '              bAllStrategies if true the stats reflect the signals as opposed to
  '                the information about virtual orders
  '**********************************************************************************
  Public Overrides Sub CalcVotedStatistics(ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, _
                              ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nRec As Integer, _
                              ByVal nBegBT As Integer, ByVal nLenBT As Integer, ByVal nBegFT As Integer, _
                              ByVal nLenFT As Integer, ByVal bAllStrategies As Boolean, _
                              ByRef tAnalyzeSettings As TypeAnalyzeSettings)
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim tVoteSignals As TypeSignals

    Dim sKey As String = tPeriod.Key()

    If mcolSignals.ContainsKey(sKey) Then
      tVoteSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)
      tVoteSignals.CalcStatistics(oDP, oSymbol, oProfitData, nRec, nBegBT, nLenBT, _
                            nBegFT, nLenFT, bAllStrategies, tAnalyzeSettings)
    End If
  End Sub

  '**********************************************************************************
  'Description : Set the voted stats to the passed value
  '**********************************************************************************
  Public Overrides Sub SetVotedStatistics(ByVal nPeriodicity As enuPeriodicity, _
                          ByVal nCompression As Short, ByRef tStats As TSTATS)
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim tVoteSignals As TypeSignals

    Dim sKey As String = tPeriod.Key()

    If mcolSignals.ContainsKey(sKey) Then
      tVoteSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)
      tVoteSignals.tStats = tStats
    End If
  End Sub

  '**********************************************************************************
  'Description : Calculate the profit statistics for the selected track
  'Parameters  : oDP               (i) pointer to object of the base DP class
  '              oSymbol           (i) the symbol object
  '              oProfitData       (i) pointer to the profit object to use
  '              nPeriodicity      (i) periodicity of interest
  '              nCompression      (i) compression of interest 
  '              nIndex            (i) index of the track of interest
  '              dBTEndDate        (i) backtest end date
  '              nBegBT            (i) begin data of backtest in the DP
  '              nLenBT            (i) length of backtest in the DP
  '**********************************************************************************
  Public Overrides Sub CalcTrackStatistics(ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, _
     ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
     ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByVal nRec As Integer, _
     ByVal nBegBT As Integer, ByVal nLenBT As Integer, ByVal nBegFT As Integer, _
     ByVal nLenFT As Integer)
    Dim nI As Integer
    Dim tSignalsOfInterest As TypeSignals

    For nI = 0 To (mcolSignals.Count - 1)
      tSignalsOfInterest = DirectCast(mcolSignals.GetByIndex(nI), TypeSignals)
      If CInt(tSignalsOfInterest.nPeriodicity) > CInt(nPeriodicity) Or _
      (tSignalsOfInterest.nPeriodicity = nPeriodicity And _
      tSignalsOfInterest.nCompression >= nCompression) Then

        If nIndex - tSignalsOfInterest.nNumTracks < 0 Then
          With tSignalsOfInterest
            .atTracks(nIndex).CalcProfitStats(oDP, oSymbol, oProfitData, nBegBT, nLenBT)
            ' The date is set before storing so the stored stats carry their own key.
            ' TypeTrack.CopyTo and Merge rekey the dictionary from that field.
            .atTracks(nIndex).tStats.dBTEndDate = dBTEndDate

            ' Dictionary.Add throws on a duplicate date, so the old entry is removed first.
            If .atTracks(nIndex).colDynamicStats.ContainsKey(dBTEndDate) Then
              .atTracks(nIndex).colDynamicStats.Remove(dBTEndDate)
            End If

            .atTracks(nIndex).colDynamicStats.Add(dBTEndDate, .atTracks(nIndex).tStats)
          End With

          Exit For
        Else
          nIndex = nIndex - tSignalsOfInterest.nNumTracks
        End If
      End If
    Next nI
  End Sub

  '**********************************************************************************
  'Description : The setter for the supplied stats given date
  '**********************************************************************************
  Public Overrides Sub SetTrackStatistics(ByVal nPeriodicity As enuPeriodicity, _
        ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, _
        ByRef tSysStats As TypeSysStats)
    Dim nI As Integer
    Dim tSignalsOfInterest As TypeSignals

    For nI = 0 To (mcolSignals.Count - 1)
      tSignalsOfInterest = DirectCast(mcolSignals.GetByIndex(nI), TypeSignals)
      If CInt(tSignalsOfInterest.nPeriodicity) > CInt(nPeriodicity) Or _
      (tSignalsOfInterest.nPeriodicity = nPeriodicity And _
      tSignalsOfInterest.nCompression >= nCompression) Then

        If nIndex - tSignalsOfInterest.nNumTracks < 0 Then
          With tSignalsOfInterest

            ' Same storage rule as CalcTrackStatistics: the stats carry dBTEndDate as their key.
            .atTracks(nIndex).tStats = tSysStats
            .atTracks(nIndex).tStats.dBTEndDate = dBTEndDate
            If .atTracks(nIndex).colDynamicStats.ContainsKey(dBTEndDate) Then
              .atTracks(nIndex).colDynamicStats.Remove(dBTEndDate)
            End If
            .atTracks(nIndex).colDynamicStats.Add(dBTEndDate, .atTracks(nIndex).tStats)
          End With

          Exit For
        Else
          nIndex = nIndex - tSignalsOfInterest.nNumTracks
        End If
      End If
    Next nI
  End Sub

  '**********************************************************************************
  'Description : Convert voted line and signal stats : no new investment
  'Parameters  : oDPFrom converting from DP
  '              oDPTo converting to DP
  '              bPreventCheating (i) true if prevent cheating mode is set
  '              bSignalsOnly if true only the signals are converted
  '              nToleranceBefore (i) how many records before vote is allowable
  '              nToleranceAfter (i) how many records after vote is allowable
  '**********************************************************************************
  Public Overrides Sub ConvertVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
      ByVal oDPFrom As CNSDPBase, ByVal oDPTo As CNSDPBase, ByVal oSymbolTo As INSSymbol, _
      ByRef tCommissions As TypeTradeCommissions, _
      ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, _
      ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim tVoteSignals As TypeSignals

    Dim sKey As String = tPeriod.Key()

    If Not mcolSignals.ContainsKey(sKey) Then Exit Sub
    tVoteSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)

    'convert the voted signals and track signals
    tVoteSignals.tVoteLine.Convert(oDPFrom, oDPTo, bPreventCheating, bSignalsOnly, nToleranceBefore, nToleranceAfter)

    ' Runs after the vote line conversion, because ConvertOrder searches the converted vote-line
    ' records.
    tVoteSignals.Convert(oDPFrom, oDPTo, oSymbolTo, tCommissions)
  End Sub

  '**********************************************************************************
  'Description : Convert the tracks
  'Parameters  : oDPFrom converting from DP
  '              oDPTo   converting to DP
  '**********************************************************************************
  Public Overrides Sub ConvertTracks(ByVal nPeriodicity As enuPeriodicity, _
      ByVal nCompression As Short, ByVal oDPFrom As CNSDPBase, _
      ByVal oDPTo As CNSDPBase, _
      ByVal bPreventCheating As Boolean, _
      ByVal bSignalsOnly As Boolean, _
      ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)

    Dim nI As Integer
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim tVoteSignals As TypeSignals
    Dim oBase1 As COTDPBase
    Dim oBase2 As COTDPBase

    Dim sKey As String = tPeriod.Key()

    If Not mcolSignals.ContainsKey(sKey) Then Exit Sub
    oBase1 = oDPFrom
    oBase2 = oDPTo

    'convert the track signals
    tVoteSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)
    ' Only tracks whose own timeframe equals the requested one are converted.
    For nI = 0 To tVoteSignals.nNumTracks - 1
      If tVoteSignals.atTracks(nI).nPeriodicity = nPeriodicity And _
         tVoteSignals.atTracks(nI).nCompression = nCompression Then
        tVoteSignals.atTracks(nI).Convert(oBase1, oBase2, bPreventCheating, bSignalsOnly, nToleranceBefore, nToleranceAfter)

      End If
    Next
  End Sub

  '**********************************************************************************
  'Description : Convert filters
  'param : bPreventCheating (i) true if prevent cheating mode is set
  '**********************************************************************************
  Public Overrides Sub ConvertFilters(ByVal nPeriodicity As enuPeriodicity, _
          ByVal nCompression As Short, ByVal oDPFrom As CNSDPBase, _
          ByVal oDPTo As CNSDPBase, _
          ByVal bPreventCheating As Boolean, ByVal bPreviousBar As Boolean)
    Dim nI As Integer
    Dim tPeriod As New CPeriod(nPeriodicity, nCompression)
    Dim tVoteSignals As TypeSignals
    Dim oBase1 As COTDPBase
    Dim oBase2 As COTDPBase

    Dim sKey As String = tPeriod.Key()

    If Not mcolSignals.ContainsKey(sKey) Then Exit Sub
    oBase1 = oDPFrom
    oBase2 = oDPTo
    'convert the voted filter
    tVoteSignals = DirectCast(mcolSignals.Item(sKey), TypeSignals)
    ' bPreviousBar is passed as the filter's bNextBar.
    tVoteSignals.tVotedFilter.Convert(oBase1, oBase2, bPreventCheating, bPreviousBar)

    'convert the track filter
    For nI = 0 To tVoteSignals.nNumFilters - 1
      tVoteSignals.atFilters(nI).Convert(oBase1, oBase2, bPreventCheating, bPreviousBar)
    Next nI
  End Sub

  '**********************************************************************************
  'Description : Copy the CVotingSignals object to another CVotingSignals object
  'Because of the complex nature of the source object and its containership to
  '  multiple object, this function is responsible just to copy the original object
  '  and the object pointed by the source object
  'Parameters  : oDestSignals the destination signals object
  '              bTracks if TRUE copy tracks signals
  '              bVote   if TRUE the vote values will be copyed
  '              bFilter if TRUE the filter statistics and signals will be copied
  '**********************************************************************************
  Public Overrides Sub CopyTo(ByVal oDestSignals As CVotingSignalsBase, _
      ByVal bTracks As Boolean, ByVal bVote As Boolean, ByVal bFilter As Boolean)
    Dim nIndex As Integer
    Dim tOrgSignals As TypeSignals
    Dim tNewSignals As TypeSignals
    Dim oDestVotingSignals As CVotingSignals

    'Destination
    oDestVotingSignals = DirectCast(oDestSignals, CVotingSignals)

    'Linked list and the rest of the collection
    oDestVotingSignals.SetSymbol(msSymbol)
    ' Copies identity, flags and signals. The unique id, the child tree and the aligned cache
    ' are not copied.
    oDestVotingSignals.SetCountry(msCountry)
    oDestVotingSignals.SetExchange(msExchange)
    oDestVotingSignals.SetSymbolType(mnSymbolType)
    oDestVotingSignals.VotedPassed = mbVotePassed
    oDestVotingSignals.mdLastBackTestDate = mdLastBackTestDate
    ' The destination's signals are replaced, not merged.
    oDestVotingSignals.mcolSignals.Clear()
    For nIndex = 0 To mcolSignals.Count - 1
      tOrgSignals = DirectCast(mcolSignals.GetByIndex(nIndex), TypeSignals)
      tNewSignals = New TypeSignals(tOrgSignals.nPeriodicity, tOrgSignals.nCompression)
      tOrgSignals.CopyTo(tNewSignals, bTracks, bVote, bFilter)

      'Update the strategy in the stats
      If Not (tOrgSignals.tStats.sig = 0) And Not (tOrgSignals.tStats.sig = SIG_NONETRIGGERED) Then
        ' Only a triggered stat takes the destination's unique id as its strategy, and only when
        ' that id is non-empty.
        If oDestSignals.UniqueID.Length > 0 Then
          tNewSignals.tStats.sStrategy = oDestSignals.UniqueID
        End If
      Else
        tNewSignals.tStats.sStrategy = ""
      End If

      ' The source key is reused, so both lists have the same keys.
      oDestVotingSignals.mcolSignals.Add(mcolSignals.GetKey(nIndex), tNewSignals)
    Next nIndex

  End Sub

  '**********************************************************************************
  'Description : Merge the tracks, vote, and statistics of a source signals object into
  '              the CVotingSignals object
  'Parameters  : oSourceSignals the interim signals object
  '              nStartRec the starting record index
  '              nEndRec the end record index
  '              bOverwriteEntireSection if TRUE overwrite will be absolute
  '                else conditional on special cases
  '**********************************************************************************
  Public Overrides Sub Merge(ByVal oSourceSignals As CVotingSignalsBase, _
      ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
      ByVal bOverwriteEntireSection As Boolean)
    Dim oSourceVotingSignals As CVotingSignals = DirectCast(oSourceSignals, CVotingSignals)
    Dim tSrcSignals As TypeSignals
    Dim tDstSignals As TypeSignals
    Dim nI As Integer
    Dim nJ As Integer

    ' Entries are paired by index, not by key, so both lists must hold the same timeframes. A
    ' count mismatch merges nothing.
    If mcolSignals.Count <> oSourceVotingSignals.mcolSignals.Count Then Exit Sub

    For nI = 0 To mcolSignals.Count - 1
      tDstSignals = DirectCast(mcolSignals.GetByIndex(nI), TypeSignals)
      tSrcSignals = DirectCast(oSourceVotingSignals.mcolSignals.GetByIndex(nI), TypeSignals)
      tDstSignals.Merge(tSrcSignals, nStartRec, nEndRec, bOverwriteEntireSection)
    Next nI

    ' This check runs after the signals merge. A child-count mismatch leaves the signals merged
    ' and the children unmerged.
    If maoTree.Length <> oSourceVotingSignals.maoTree.Length Then Exit Sub
    For nJ = 0 To maoTree.Length - 1
      maoTree(nJ).Merge(oSourceVotingSignals.maoTree(nJ), nStartRec, nEndRec, bOverwriteEntireSection)
    Next nJ
  End Sub

  '**********************************************************************************
  'Description : return the number of connecting signals
  '**********************************************************************************
  Public Overrides Property NumChildSignals() As Integer
    Get
      Return maoTree.Length
    End Get
    Set(ByVal value As Integer)
      ' ReDim Preserve keeps the existing children. Setting 0 leaves an empty array.
      ReDim Preserve maoTree(value - 1)
    End Set
  End Property

  '**********************************************************************************
  'Description : the connecting signals of the tree structure
  '**********************************************************************************
  Public Overrides Property ChildSignals(ByVal nIndex As Integer) As CVotingSignalsBase
    Get
      Return maoTree(nIndex)
    End Get
    Set(ByVal oChildSignals As CVotingSignalsBase)
      maoTree(nIndex) = oChildSignals
    End Set
  End Property

  '**********************************************************************************
  'Description : return the aligned signals
  '**********************************************************************************
  Public Overrides Function GetAlignedSignals(ByRef aoAlignSignals() As CVotingSignalsBase) As Integer
    If mcolAlignSignals.Count = 0 Then
      Return 0
    End If

    ' Values come back in PCKey order, which is ascending offset.
    ReDim aoAlignSignals(mcolAlignSignals.Count - 1)
    mcolAlignSignals.Values.CopyTo(aoAlignSignals, 0)
    Return mcolAlignSignals.Count
  End Function

  '**********************************************************************************
  'Description : returns the signals pointer found within the connecting signals tree based
  '              on the incoming unique id
  '**********************************************************************************
  Public Overrides Function GetSignals(ByVal sUniqueId As String) As CVotingSignalsBase
    Return GetSignalsEx(sUniqueId, -1)
  End Function

  '**********************************************************************************
  'Description : returns the signals pointer found within the connecting signals tree 
  '              based on strategy type
  '**********************************************************************************
  Public Overrides Function GetStrategySignals(ByVal sStrategy As String) As CVotingSignalsBase
    ' A depth of 2 searches this object, its children and its grandchildren.
    Return GetSignalsEx(sStrategy, 2)
  End Function

  '**********************************************************************************
  'Description : returns the signals pointer found within the connecting signals tree based
  '              on the incoming unique id
  '**********************************************************************************
  Public Overrides Function GetSignalsEx(ByVal sUniqueId As String, ByVal nMaxLevelDeep As Integer) As CVotingSignalsBase
    Dim nI As Integer
    Dim oFoundSignals As CVotingSignalsBase = Nothing

    'First we check ourselves
    If msUniqueId = sUniqueId Then
      oFoundSignals = Me
    Else
      If nMaxLevelDeep <> 0 Then
        ' -1 means no depth limit, and 0 checks only this object. The search is depth-first, and
        ' the first match in child order wins.
        If nMaxLevelDeep <> -1 Then nMaxLevelDeep = nMaxLevelDeep - 1

        For nI = 0 To maoTree.Length - 1
          oFoundSignals = maoTree(nI).GetSignalsEx(sUniqueId, nMaxLevelDeep)
          If Not (oFoundSignals Is Nothing) Then Exit For
        Next nI
      End If
    End If

    Return oFoundSignals
  End Function

  '**********************************************************************************
  'Description : Provide access to the unique ID
  '**********************************************************************************
  Public Overrides ReadOnly Property UniqueID() As String
    Get
      Return msUniqueId
    End Get
  End Property
  Friend Sub SetUniqueId(ByVal sUniqueId As String)
    msUniqueId = sUniqueId
  End Sub

  '**********************************************************************************
  'Description : Flag return that specifies whether the has vote or not
  '**********************************************************************************
  Public Overrides ReadOnly Property HasVote() As Boolean
    Get
      Return mbHasVote
    End Get
  End Property

  '**********************************************************************************
  'Description : Flag return that specifies whether the has tracks or not
  '**********************************************************************************
  Public Overrides ReadOnly Property HasTracks() As Boolean
    Get
      Return mbHasTracks
    End Get
  End Property

  '**********************************************************************************
  'Description : Flag return that specifies whether the has filters or not
  '**********************************************************************************
  Public Overrides ReadOnly Property HasFilters() As Boolean
    Get
      Return mbHasFilters
    End Get
  End Property

  '**********************************************************************************
  'Description : Compare the signals object with another CVotingSignals object
  'Returns     : 0    if both objects are equal,
  '               -1  if source is less than destination
  '               1   if source is larger than destination
  '**********************************************************************************
  Public Function CompareTo(ByVal oObj As Object) As Integer Implements IComparable.CompareTo
    If oObj Is Nothing Then Return 1

    If Not TypeOf oObj Is CVotingSignals Then
      Throw New ArgumentException("Invalid object type (!=CVotingSignals).", oObj.ToString())
    End If

    Dim nI As Integer
    Dim nRetVal As Integer
    ' Fields are compared in a fixed order, and the first difference decides.
    Dim oVotingSignalsCompare As CVotingSignals = DirectCast(oObj, CVotingSignals)

    'All fields are important manipulate that
    nRetVal = String.Compare(msSymbol, oVotingSignalsCompare.Symbol)
    If nRetVal <> 0 Then Return nRetVal

    'All fields are important manipulate that
    nRetVal = String.Compare(msCountry, oVotingSignalsCompare.Country)
    If nRetVal <> 0 Then Return nRetVal

    'All fields are important manipulate that
    nRetVal = String.Compare(msExchange, oVotingSignalsCompare.Exchange)
    If nRetVal <> 0 Then Return nRetVal

    'All fields are important manipulate that
    nRetVal = mnSymbolType.CompareTo(oVotingSignalsCompare.SymbolType)
    If nRetVal <> 0 Then Return nRetVal

    'All fields are important manipulate that
    nRetVal = String.Compare(msUniqueId, oVotingSignalsCompare.UniqueID)
    If nRetVal <> 0 Then Return nRetVal

    'All fields are important manipulate that
    nRetVal = mbHasTracks.CompareTo(oVotingSignalsCompare.HasTracks)
    If nRetVal <> 0 Then Return nRetVal

    'All fields are important manipulate that
    nRetVal = mbHasVote.CompareTo(oVotingSignalsCompare.HasVote)
    If nRetVal <> 0 Then Return nRetVal

    'All fields are important manipulate that
    nRetVal = mbHasFilters.CompareTo(oVotingSignalsCompare.HasFilters)
    If nRetVal <> 0 Then Return nRetVal

    'All fields are important manipulate that
    nRetVal = maoTree.GetLength(0).CompareTo(oVotingSignalsCompare.NumChildSignals)
    If nRetVal <> 0 Then Return nRetVal
    ' Children are compared recursively and pairwise by index. Both must be CVotingSignals.
    For nI = 0 To maoTree.GetLength(0) - 1
      Dim oChildVotingSignals As CVotingSignals
      Dim oVotingSignals As CVotingSignals
      oVotingSignals = DirectCast(maoTree(nI), CVotingSignals)
      oChildVotingSignals = DirectCast(oVotingSignalsCompare.ChildSignals(nI), CVotingSignals)
      nRetVal = oVotingSignals.CompareTo(oChildVotingSignals)
      If nRetVal <> 0 Then Return nRetVal
    Next nI

    'Continue comparing the rest
    nRetVal = mcolSignals.Count.CompareTo(oVotingSignalsCompare.mcolSignals.Count)
    If nRetVal <> 0 Then Return nRetVal

    Dim tSignals As CVotingSignals.TypeSignals
    Dim sKey As String
    For nI = 0 To mcolSignals.Count - 1
      sKey = CStr(mcolSignals.GetKey(nI))
      ' Keys are compared first, so lists with different timeframes order by key.
      nRetVal = sKey.CompareTo(CStr(oVotingSignalsCompare.mcolSignals.GetKey(nI)))
      If nRetVal <> 0 Then Return nRetVal

      tSignals = DirectCast(mcolSignals.GetByIndex(nI), CVotingSignals.TypeSignals)
      nRetVal = tSignals.CompareTo(DirectCast(oVotingSignalsCompare.mcolSignals.GetByIndex(nI), CVotingSignals.TypeSignals))
      If nRetVal <> 0 Then Return nRetVal
    Next nI

    Return 0
  End Function

  '**********************************************************************************
  'Description : Reads an instance from binary file.
  'Parameters  : oBin - instance of binary reader to read from
  '**********************************************************************************
  Public Overrides Sub FromBinary(ByVal oBin As BinaryReader)
    'These fields get written first in all versions.
    msSymbol = StringFromBinary(oBin)
    ' The stream order is symbol, country, exchange, Int16 symbol type, unique id, then six
    ' Booleans. The writer must keep this order.
    msCountry = StringFromBinary(oBin)
    msExchange = StringFromBinary(oBin)
    mnSymbolType = CType(oBin.ReadInt16, enuSymbolType)
    msUniqueId = StringFromBinary(oBin)
    mbVotePassed = oBin.ReadBoolean()
    mbHasVote = oBin.ReadBoolean()

    Dim bHasFilterTracks As Boolean
    ' The scores and filter-tracks flags are not kept. They only steer how each TypeSignals is
    ' read.
    Dim bHasScores As Boolean = oBin.ReadBoolean()
    mbHasTracks = oBin.ReadBoolean()
    mbHasFilters = oBin.ReadBoolean()
    bHasFilterTracks = oBin.ReadBoolean()

    'Read the collection of signals
    Dim nI As Integer
    ' Int32 count of timeframe entries. With 0 the list is empty.
    Dim nNumSymbols As Integer = oBin.ReadInt32()

    mcolSignals = New System.Collections.SortedList(nNumSymbols)
    Dim tPeriod As CPeriod
    Dim tSignals As TypeSignals
    For nI = 0 To nNumSymbols - 1
      tSignals = New TypeSignals(oBin, mbHasVote, mbHasTracks, mbHasFilters, bHasFilterTracks, bHasScores)
      tPeriod = New CPeriod(tSignals.nPeriodicity, tSignals.nCompression)
      ' SortedList.Add throws if two entries give the same period key.
      mcolSignals.Add(tPeriod.Key(), tSignals)
    Next nI

    'Read the collection of connecting signals
    nNumSymbols = oBin.ReadInt32()

    ' Children follow as nested records, each read recursively by the same layout.
    ReDim maoTree(nNumSymbols - 1)
    For nI = 0 To maoTree.Length - 1
      maoTree(nI) = New CVotingSignals(oBin)
    Next nI
  End Sub

  Public Function TryGetAlignedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                                       ByVal nOffset As Integer, ByRef oAlignSignal As CVotingSignalsBase) As Boolean
    Return mcolAlignSignals.TryGetValue(PCKey(nPeriodicity, nCompression, nOffset), oAlignSignal)
  End Function

  Public Function ContainsAlignedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                                         ByVal nOffset As Integer) As Boolean
    Return mcolAlignSignals.ContainsKey(PCKey(nPeriodicity, nCompression, nOffset))
  End Function

  Public Sub AddAlignedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                               ByVal nOffset As Integer, ByVal oAlignSignals As CVotingSignalsBase)
    Dim sKey As String = PCKey(nPeriodicity, nCompression, nOffset)

    If mcolAlignSignals.ContainsKey(sKey) Then
      mcolAlignSignals.Remove(sKey)
    End If

    ' Passing Nothing only removes the entry.
    If Not (oAlignSignals Is Nothing) Then
      mcolAlignSignals.Add(sKey, oAlignSignals)
    End If
  End Sub

  Private Function PCKey(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer) As String
    ' The offset is padded to 5 digits so the string keys sort by offset. Example: offset 3,
    ' periodicity value 2 and compression 1 give "00003;2;1".
    Return nOffset.ToString().PadLeft(5, "0"c) & ";" & CInt(nPeriodicity).ToString() & ";" & nCompression.ToString()
  End Function

  Public Property LastBackTestDate() As Date
    Get
      Return mdLastBackTestDate
    End Get
    Set(ByVal value As Date)
      mdLastBackTestDate = value
    End Set
  End Property

  Public Property DPLastBackTest() As CNSDPBase
    Get
      Return moDPLastBackTest
    End Get
    Set(ByVal value As CNSDPBase)
      moDPLastBackTest = value
    End Set
  End Property

#Region " Private Structures "

  Partial Private Class TypeSignals
    Implements IComparable

    ''' <summary>
    ''' One timeframe's vote line, tracks, filters, scores, sources, orders and stats. As a class
    ''' it is shared by reference through mcolSignals.
    ''' </summary>
    Public nPeriodicity As enuPeriodicity
    Public nCompression As Short
    Public tVoteLine As TypeTrack
    Public atTracks() As TypeTrack
    Public nNumTracks As Short
    Public tVotedFilter As TypeFilter
    Public atFilters() As TypeFilter
    Public nNumFilters As Short
    Public nTickCount As Integer 'market volume 
    Public anLongScore() As Short 'long tracks vote line scores
    Public anShortScore() As Short 'short tracks vote line scores
    Public aoOrders() As COrderStrategy
    Public nNumOrders As Integer
    Public asSources() As String
    Public nNumSources As Integer
    Public tStats As TSTATS

    '**********************************************************************************
    'Description : The constructor that reads the class from the disk
    'Parameters  : oBinReader     (i) the binary reader where the data is stored
    'Returns     : nothing
    '**********************************************************************************
    Public Sub New(ByVal oBinReader As BinaryReader, ByVal bVoteLine As Boolean, _
              ByVal bSystemTracks As Boolean, ByVal bVotedFilter As Boolean, _
              ByVal bFilterTracks As Boolean, ByVal bScores As Boolean)
      ' Names start as empty strings before the stream is read.
      tVoteLine.sSystem = ""
      tVotedFilter.sName = ""
      tVotedFilter.sShortName = ""
      FromBinary(oBinReader, bVoteLine, bSystemTracks, bVotedFilter, _
           bFilterTracks, bScores)
    End Sub

    '**********************************************************************************
    'Description : The constructor for an empty signals set
    'Parameters  : nPeriodicity     (i) the signals periodicity
    '              nCompression     (i) the signals compression
    'Returns     : Nothing
    '**********************************************************************************
    Public Sub New(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
      tVoteLine.sSystem = ""
      tVotedFilter.sName = ""
      tVotedFilter.sShortName = ""
      Me.nPeriodicity = nPeriodicity
      Me.nCompression = nCompression
      ' A new entry reports no triggered signal.
      tStats.sig = SIG_NONETRIGGERED
    End Sub

    '**********************************************************************************
    'Description : This is the procedure that merges signals. The tracks, the filters,
    '              the vote line, the scores, the sources and the orders of the
    '              source are merged into this object.
    'Parameters  : tSourceSignals the source signals object
    '              nStartRec the recrod index of the starting point
    '              nEndRec the recrod index of the end point
    '              bOverwriteEntireSection when true then the section will be overwriteen
    '**********************************************************************************
    Public Sub Merge(ByVal tSourceSignals As TypeSignals, _
          ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
          ByVal bOverwriteEntireSection As Boolean)
      ' Tracks and filters are matched by name. Source items without a match are ignored, so
      ' merging never adds tracks or filters.
      Dim nDstStartRec As Integer
      Dim nSrcStartRec As Integer
      Dim nIndex As Integer
      Dim tOrgTrack As TypeTrack
      Dim tOrgFilter As TypeFilter

      'Fix the track block with the latest configuration
      If tSourceSignals.nNumTracks > 0 Then
        ' The nNumTracks guard keeps For Each off a Nothing array. The loop visits every
        ' element, so the array length must equal nNumTracks.
        For Each tOrgTrack In tSourceSignals.atTracks
          nIndex = FindTrack(tOrgTrack.sSystem, nPeriodicity, nCompression)
          If nIndex >= 0 Then
            atTracks(nIndex).Merge(tOrgTrack, nStartRec, nEndRec, bOverwriteEntireSection, _
              False, 0, 0)
          End If
        Next tOrgTrack
      End If

      If tSourceSignals.nNumFilters > 0 Then
        For Each tOrgFilter In tSourceSignals.atFilters
          ' Filters are matched by name without regard to case.
          nIndex = FindFilter(tOrgFilter.sName)
          If nIndex >= 0 Then
            atFilters(nIndex).Merge(tOrgFilter, nStartRec, nEndRec, bOverwriteEntireSection)
          End If
        Next tOrgFilter
      End If

      ' The vote line is merged with bVoteLine True.
      tVotedFilter.Merge(tSourceSignals.tVotedFilter, nStartRec, nEndRec, bOverwriteEntireSection)
      tVoteLine.Merge(tSourceSignals.tVoteLine, nStartRec, nEndRec, _
                  bOverwriteEntireSection, True, nSrcStartRec, nDstStartRec)

      'must merge scores and order
      MergeScoresV1(tSourceSignals, nStartRec, nEndRec)

      ' Sources and scores use nStartRec..nEndRec, not the realignment records returned by the
      ' vote line merge.
      MergeSourcesV1(tSourceSignals, nStartRec, nEndRec)

      'Merge Orders
      MergeOrders(tSourceSignals, nStartRec, nEndRec, bOverwriteEntireSection)
    End Sub

    '**********************************************************************************
    'Description : Merge the long/short scores
    '**********************************************************************************
    Private Sub MergeScores(ByVal tSourceSignals As TypeSignals, _
        ByVal nSrcStartRec As Integer, ByVal nDstStartRec As Integer)
      Dim nI As Integer
      Dim nRecCount As Integer

      If anLongScore Is Nothing Then Exit Sub
      If anLongScore.Length = 0 Then Exit Sub

      If nSrcStartRec < 0 Then
        If nDstStartRec >= 0 Then
          For nI = nDstStartRec To anShortScore.Length - 1
            anShortScore(nI) = 0
            anLongScore(nI) = 0
          Next nI
        End If
      Else
        nRecCount = anShortScore.Length - nSrcStartRec
        System.Array.Copy(tSourceSignals.anShortScore, nSrcStartRec, anShortScore, nSrcStartRec, nRecCount)
        System.Array.Copy(tSourceSignals.anLongScore, nSrcStartRec, anLongScore, nSrcStartRec, nRecCount)
      End If
    End Sub

    '**********************************************************************************
    'Description : Merge the sources
    '**********************************************************************************
    Private Sub MergeSources(ByVal tSourceSignals As TypeSignals, _
        ByVal nSrcStartRec As Integer, ByVal nDstStartRec As Integer)
      Dim nI As Integer
      Dim nRecCount As Integer

      If nNumSources = 0 Then
        If tSourceSignals.nNumSources = 0 Then Exit Sub
        nNumSources = tSourceSignals.nNumSources
        ReDim asSources(0 To nNumSources - 1)
      End If

      If nSrcStartRec < 0 Then
        If nDstStartRec >= 0 Then
          For nI = nDstStartRec To nNumSources - 1
            asSources(nI) = String.Empty
          Next nI
        End If
      Else
        nRecCount = nNumSources - nSrcStartRec
        System.Array.Copy(tSourceSignals.asSources, nSrcStartRec, asSources, nSrcStartRec, nRecCount)
      End If
    End Sub

    '**********************************************************************************
    'Description : Merge scores 
    '**********************************************************************************
    Private Sub MergeScoresV1(ByVal tSourceSignals As TypeSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
      Dim nLenCopy As Integer

      ' The range is inclusive. Example: 10 to 19 copies 10 records at the same indexes.
      nLenCopy = nEndRec - nStartRec + 1
      If nLenCopy <= 0 Then Exit Sub
      ' An empty source clears both score arrays.
      If tSourceSignals.anLongScore Is Nothing OrElse tSourceSignals.anLongScore.Length = 0 Then
        ReDim anLongScore(-1)
        ReDim anShortScore(-1)
        Exit Sub
      End If

      ' ReDim without Preserve clears the array. After a resize, only the copied range holds
      ' values.
      If anLongScore Is Nothing OrElse anLongScore.Length <> tSourceSignals.anLongScore.Length Then
        ReDim anLongScore(tSourceSignals.anLongScore.Length - 1)
      End If

      If anShortScore Is Nothing OrElse anShortScore.Length <> tSourceSignals.anLongScore.Length Then
        ReDim anShortScore(tSourceSignals.anShortScore.Length - 1)
      End If
      System.Array.Copy(tSourceSignals.anLongScore, nStartRec, anLongScore, nStartRec, nLenCopy)
      System.Array.Copy(tSourceSignals.anShortScore, nStartRec, anShortScore, nStartRec, nLenCopy)
    End Sub

    '**********************************************************************************
    'Description : Merge sources 
    '**********************************************************************************
    Private Sub MergeSourcesV1(ByVal tSourceSignals As TypeSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
      Dim nLenCopy As Integer

      nLenCopy = nEndRec - nStartRec + 1
      If nLenCopy <= 0 Then Exit Sub
      If tSourceSignals.asSources Is Nothing OrElse tSourceSignals.asSources.Length = 0 Then
        ReDim asSources(-1)
        nNumSources = 0
        Exit Sub
      End If

      ' Like the scores, a resize clears everything outside the copied range.
      If asSources Is Nothing OrElse asSources.Length <> tSourceSignals.asSources.Length Then
        ReDim asSources(tSourceSignals.asSources.Length - 1)
      End If
      System.Array.Copy(tSourceSignals.asSources, nStartRec, asSources, nStartRec, nLenCopy)
    End Sub

    '**********************************************************************************
    'Description : Merge Orders
    '**********************************************************************************
    Private Sub MergeOrders(ByVal tSourceSignals As TypeSignals, ByVal nStartRec As Integer, _
                ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean)
      Dim aoSrcOrders() As COrderStrategy
      Dim nCountSrcOrders As Integer
      Dim nCountDstOrders As Integer
      Dim nIndexDstOrders As Integer
      Dim nIndexSrcOrders As Integer
      Dim nI As Integer

      ' Orders from nStartRec onwards are taken from the source, and earlier destination orders
      ' are kept. Example: destination signal entries 5, 20, 40 with the order at 5 exiting on
      ' 12, and source entries 3, 18, 35. With nStartRec 15 the destination keeps the order at 5
      ' and gains the source orders at 18 and 35, so it ends with 3 orders.
      nIndexSrcOrders = -1
      nIndexDstOrders = -1

      ' nIndexDstOrders is the first destination order whose signal entry is at or after
      ' nStartRec, or -1 when none is. Orders are assumed to be in ascending entry order.
      For nI = 0 To nNumOrders - 1
        If aoOrders(nI).nSigEntryRec >= nStartRec Then
          nIndexDstOrders = nI
          Exit For
        End If
      Next nI

      If nIndexDstOrders < 0 Then
        nCountDstOrders = nNumOrders
      Else
        nCountDstOrders = nIndexDstOrders
      End If
      ' A source order is accepted only if it starts at or after nStartRec and not before the
      ' exit of the last kept destination order, so the kept and appended orders do not overlap.
      For nI = 0 To tSourceSignals.nNumOrders - 1
        If tSourceSignals.aoOrders(nI).nSigEntryRec >= nStartRec Then
          ' When no destination order is kept, OrElse skips the exit test, so aoOrders(-1) is
          ' never read.
          If nCountDstOrders <= 0 OrElse tSourceSignals.aoOrders(nI).nSigEntryRec >= aoOrders(nCountDstOrders - 1).nExitRec Then
            nIndexSrcOrders = nI
            Exit For
          End If
        End If
      Next nI
      ' With no source order to append, the destination is cut at its first order in the
      ' section. If there was none, it is left untouched.
      If nIndexSrcOrders < 0 Then
        If nIndexDstOrders >= 0 Then
          nNumOrders = nIndexDstOrders
          ReDim Preserve aoOrders(nNumOrders - 1)
        End If
      Else
        If nIndexDstOrders < 0 Then
          ' When every destination order lies before the section and the last one has
          ' nExitExecution 496, the source orders are not appended.
          If nNumOrders > 0 AndAlso aoOrders(nNumOrders - 1).nExitExecution = 496 Then
            Return
          End If
          nIndexDstOrders = nNumOrders
        End If

        nCountSrcOrders = tSourceSignals.nNumOrders - nIndexSrcOrders
        ' The source array is cloned before copying. Array.Copy from the clone is therefore
        ' unaffected by the resize of aoOrders, even when both objects share an array.
        aoSrcOrders = DirectCast(tSourceSignals.aoOrders.Clone(), COrderStrategy())
        ' Resizes to the kept destination prefix plus the source tail. ReDim Preserve keeps the
        ' prefix.
        If nIndexDstOrders + nCountSrcOrders <> nNumOrders Then
          nNumOrders = nIndexDstOrders + nCountSrcOrders
          ReDim Preserve aoOrders(nNumOrders - 1)
        End If
        If nCountSrcOrders > 0 Then
          System.Array.Copy(aoSrcOrders, nIndexSrcOrders, aoOrders, nIndexDstOrders, _
            nCountSrcOrders)
        End If
      End If

    End Sub

    '**********************************************************************************
    'Description : Find the index of the required track
    'Parameters  : sName         (i) the system name
    '              nPeriodicity  (i) the periodicity for which to find the system
    '              nCompression  (i) the compression for which to find the system
    'Returns     : the index of the track in the atTracks array
    '**********************************************************************************
    Public Function FindTrack(ByVal sName As String, ByVal nPeriodicity As enuPeriodicity, _
                  ByVal nCompression As Short) As Integer
      Dim nI As Integer

      ' The system name is matched with case. FindFilter ignores case.
      For nI = 0 To nNumTracks - 1
        If atTracks(nI).sSystem = sName And _
        atTracks(nI).nPeriodicity = nPeriodicity And _
        atTracks(nI).nCompression = nCompression Then

          Return nI
        End If
      Next nI
      Return -1
    End Function

    '**********************************************************************************
    'Description : Find the named filter if any
    'Parameters  : sName        (i) the filter name
    'Returns     : index of the found filter or -1
    '**********************************************************************************
    Public Function FindFilter(ByVal sName As String) As Integer
      Dim nI As Integer

      For nI = 0 To nNumFilters - 1
        If String.Compare(atFilters(nI).sName, sName, True) = 0 Then
          Return nI
        End If
      Next nI
      Return -1
    End Function

    '**********************************************************************************
    'Description : Convert the scores and the orders
    '**********************************************************************************
    Public Sub Convert(ByVal oDPFrom As COTDPBase, ByVal oDPTo As COTDPBase, _
                 ByVal oSymbolTo As INSSymbol, ByVal tCommissions As TypeTradeCommissions)
      Dim anNewLongScore() As Short
      Dim anNewShortScore() As Short
      Dim aoNewOrders() As COrderStrategy
      Dim blnExchRateCalculated As Boolean
      Dim bExactMatch As Boolean
      Dim nI As Integer
      Dim nThisRec As Integer
      Dim nPrevRec As Integer
      Dim tProfitData As CProfitData = Nothing
      Dim nTransferRec As Integer
      Dim tProfit As TypeProfit

      ' All three new arrays are sized to the destination record count. Missing score arrays
      ' become all-zero arrays of that length, not Nothing.
      ReDim anNewLongScore(oDPTo.NumRec - 1)
      ReDim anNewShortScore(oDPTo.NumRec - 1)
      ReDim aoNewOrders(oDPTo.NumRec - 1)

      ' An exact match needs the same periodicity, the same compression, and the same symbol
      ' compared without regard to case.
      bExactMatch = (oDPFrom.Periodicity = oDPTo.Periodicity AndAlso oDPFrom.Compression = oDPTo.Compression AndAlso _
                     String.Compare(oDPFrom.Symbol, oDPTo.Symbol, True) = 0)
      'Convert the score stream
      If Not anLongScore Is Nothing Then
        ' Only non-zero scores are carried over. Each one fills the destination records from
        ' just after the previous mapped record up to its own mapped record.
        nPrevRec = -1
        For nI = 0 To anLongScore.Length - 1
          If anLongScore(nI) <> 0 Then
            nThisRec = CStrategyBlockUtils.ConvertRecord(oDPFrom, oDPTo, nI, bExactMatch, True)
            If nThisRec >= 0 Then
              ' Example: non-zero scores on source records 2 and 5 that map to destination
              ' records 1 and 3. Destination 0–1 get the first score, 2–3 get the second, and
              ' later records stay 0.
              For nTransferRec = nPrevRec + 1 To nThisRec
                anNewLongScore(nTransferRec) = anLongScore(nI)
              Next nTransferRec
              nPrevRec = nThisRec
            End If
          End If
        Next nI
      End If
      anLongScore = anNewLongScore

      'Convert the score stream
      If Not anShortScore Is Nothing Then
        nPrevRec = -1
        For nI = 0 To anShortScore.Length - 1
          If anShortScore(nI) <> 0 Then
            nThisRec = CStrategyBlockUtils.ConvertRecord(oDPFrom, oDPTo, nI, bExactMatch, True)
            If nThisRec >= 0 Then
              For nTransferRec = nPrevRec + 1 To nThisRec
                anNewShortScore(nTransferRec) = anShortScore(nI)
              Next nTransferRec
              nPrevRec = nThisRec
            End If
          End If
        Next nI
      End If
      anShortScore = anNewShortScore

      ' Orders are converted in order and compacted. nThisRec is the next free slot in
      ' aoNewOrders.
      nThisRec = 0
      For nI = 0 To nNumOrders - 1
        ' A failed conversion drops the order, except the case handled below.
        If ConvertOrder(oDPFrom, oDPTo, bExactMatch, aoOrders(nI), aoNewOrders(nThisRec)) Then
          nThisRec = nThisRec + 1
        Else
          'this happens if the last order is the open one. If all sigs are erased then there
          'is no open order...But keep the order as it was there
          If aoOrders(nI).nEntryRec = oDPFrom.NumRec - 1 And aoOrders(nI).nExitRec = 0 Then
            ' Profit data is fetched once, on the first order that needs it, and reused for any
            ' later ones.
            If Not blnExchRateCalculated Then
              tProfitData = CProfitData.GetProfitData(oSymbolTo, oDPTo)
              blnExchRateCalculated = True
            End If
            With aoNewOrders(nThisRec)
              .fEntryValue = oDPTo.Open(.nEntryRec)

              tProfitData.SetExchangeRate(.nEntryRec, .fEntryValue)
              .fEntryExchangeRate = CSng(tProfitData.ExchangeRate)

              'Margin is dependent in the dollar value
              .fMargin = CSng(tProfitData.Margin)

              .nSigExitRec = oDPTo.NumRec - 1
              .nExitRec = oDPTo.NumRec - 1
              .nExitExecution = 251658240
              'If it is sold then exit prices assing the close
              .fExitValue = oDPTo.Close(oDPTo.NumRec - 1)
              tProfitData.SetExchangeRate(.nExitRec, .fExitValue)
              .fExitExchangeRate = CSng(tProfitData.ExchangeRate)
            End With

            tProfit.Calculate(oDPTo.ArrTBO, oDPTo.TradePeriodPC.NumBarsPerYear, tProfitData, tCommissions, aoNewOrders(nThisRec))
            nThisRec = nThisRec + 1
          End If

        End If
      Next nI
      'Resize this code for the new number of orders
      ReDim Preserve aoNewOrders(nThisRec - 1)
      ' ReDim Preserve with nThisRec 0 leaves an empty array, so nNumOrders and the array length
      ' stay equal.
      aoOrders = aoNewOrders
      nNumOrders = nThisRec
    End Sub

    Public Function ConvertOrder(ByVal oDPFrom As COTDPBase, ByVal oDPTo As COTDPBase, _
                ByVal bExactMatch As Boolean, ByVal oOrderSrc As COrderStrategy, _
                ByRef oOrderDst As COrderStrategy) As Boolean
      Dim nThisRec As Integer
      Dim nI As Integer

      ' oOrderDst starts as the source order, and only the four record fields are replaced. A
      ' False result can leave it partly updated.
      oOrderDst = oOrderSrc

      nThisRec = CStrategyBlockUtils.ConvertRecord(oDPFrom, oDPTo, oOrderSrc.nSigEntryRec, bExactMatch, False)
      If nThisRec < 0 Then Return False
      ' Array.BinarySearch needs tVoteLine.anRec ascending and already in destination records.
      ' ConvertVoteLine therefore converts the vote line before this runs.
      nI = Array.BinarySearch(Of Integer)(tVoteLine.anRec, nThisRec)
      If nI < 0 Then Return False

      'The NEW entry record must be a trading signals
      If (tVoteLine.anSig(nI) And 7) = 0 AndAlso (tVoteLine.anSig(nI) And 14336) = 0 Then
        Return False
      End If
      ' Each mapped record must exist in the vote line and carry the bits tested here. Otherwise
      ' the order is rejected.
      oOrderDst.nSigEntryRec = nThisRec

      'Correct the open record only of we have a price attach to it
      If oOrderSrc.nEntryRec <> oOrderSrc.nSigEntryRec Then
        nThisRec = CStrategyBlockUtils.ConvertRecord(oDPFrom, oDPTo, oOrderSrc.nEntryRec, bExactMatch, False)
        If nThisRec < 0 Then Return False

        nI = Array.BinarySearch(Of Integer)(tVoteLine.anRec, nThisRec)
        If nI < 0 Then Return False
        If (tVoteLine.anSig(nI) And 196608) = 0 Then
          Return False
        End If
      End If
      ' When the entry equals the signal entry, nThisRec still holds the signal entry's mapping,
      ' so both fields get the same destination record.
      oOrderDst.nEntryRec = nThisRec

      'Preserve the signals of the trade if they exist
      nThisRec = CStrategyBlockUtils.ConvertRecord(oDPFrom, oDPTo, oOrderSrc.nSigExitRec, bExactMatch, False)
      If nThisRec < 0 Then Return False
      nI = Array.BinarySearch(Of Integer)(tVoteLine.anRec, nThisRec)
      If nI < 0 Then Return False
      'The Exit record must be a trading signals
      If (tVoteLine.anSig(nI) And 496) = 0 AndAlso (tVoteLine.anSig(nI) And 14336) = 0 Then
        Return False
      End If
      oOrderDst.nSigExitRec = nThisRec

      'Correct the exit record only of we have a price attach to it
      If oOrderSrc.nExitRec <> oOrderSrc.nSigExitRec Then
        nThisRec = CStrategyBlockUtils.ConvertRecord(oDPFrom, oDPTo, oOrderSrc.nExitRec, bExactMatch, False)
        If nThisRec < 0 Then Return False
        nI = Array.BinarySearch(Of Integer)(tVoteLine.anRec, nThisRec)
        If nI < 0 Then Return False
        If (tVoteLine.anSig(nI) And 786432) = 0 Then
          Return False
        End If
      End If
      ' As with the entry, an exit equal to the signal exit reuses the mapping computed just
      ' above.
      oOrderDst.nExitRec = nThisRec

      Return True
    End Function

    '**********************************************************************************
    'Description : Return the signals for the selected periodicity and compression
    'Parameters  : anSig returns the signals vote line
    '              anLongScore returns the long scores
    '              anShortScore returns the short scores
    'Returns     : the number of DP records returned
    '**********************************************************************************
    Public Function GetSignalsRange(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
        ByRef anSig() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
      'Based on the low record and number of records count the number of
      Dim nNumSignals As Integer = tVoteLine.GetSignalsRange(nStartRec, nNumRec, anSig)

      ' Returns 0 and Nothing scores when the vote line has no signal in the range.
      If nNumSignals = 0 Then
        anLongScore = Nothing
        anShortScore = Nothing
        Return Nothing
      End If

      If Not Me.anLongScore Is Nothing Then
        ReDim anLongScore(Me.anLongScore.Length)
        Me.anLongScore.CopyTo(anLongScore, 0)
      End If

      If Not Me.anShortScore Is Nothing Then
        ReDim anShortScore(Me.anShortScore.Length)
        Me.anShortScore.CopyTo(anShortScore, 0)
      End If

      ' The return value is the length of the record-indexed array. Example: start 100 and 50
      ' records give 150.
      Return nStartRec + nNumRec
    End Function

    Public Sub SetSignalsSource(ByVal asSource() As String, ByVal nNumSignalsSource As Integer)
      If nNumSignalsSource > tVoteLine.nNumSignals Then
        nNumSignalsSource = tVoteLine.nNumSignals
      End If

      ' Sized to the vote line's signal count. Slots past the copied sources stay Nothing.
      ReDim asSources(0 To tVoteLine.nNumSignals - 1)
      nNumSources = nNumSignalsSource
      System.Array.Copy(asSource, asSources, nNumSignalsSource)
    End Sub

    '**********************************************************************************
    'Description : Calculate statistics
    'Parameters  : oDP           (i) pointer to object of the base DP class
    '              oSymbol       (i) the symbol object
    '              oProfitData   (i) the profit object
    '              nRec         (i) DP record index
    '              nBegBT        (i) begin data of backtest in the DP
    '              nLenBT        (i) length of backtest in the DP
    '              nBegFT        (i) begin data of forward test in the DP
    '              nLenFT        (i) length of forward test in the DP
    '              bAllStrategies (i) TRUE reflects stats based on numbers
    '                               voted, FALSE reflects stats based on the
    '                               virtual strategy
    'Returns     : nothing
    '**********************************************************************************
    Public Sub CalcStatistics(ByVal oDP As COTDPBase, ByVal oSymbol As INSSymbol, _
          ByVal oProfitData As IProfitData, ByVal nRec As Integer, _
          ByVal nBegBT As Integer, ByVal nLenBT As Integer, _
          ByVal nBegFT As Integer, ByVal nLenFT As Integer, _
          ByVal bAllStrategies As Boolean, _
          ByVal tAnalyzeSettings As TypeAnalyzeSettings)

      Dim nI As Integer
      Dim tEmpty As TSTATS

      ' The cutoff survives the reset. Everything else starts from the untriggered state.
      tEmpty.nAdvCutoff = tStats.nAdvCutoff
      tStats = tEmpty
      tStats.sig = SIG_NONETRIGGERED
      tStats.sStrategy = ""
      tStats.dBTBeginDate = #12:00:00 AM#
      tStats.dBTEndDate = #12:00:00 AM#

      ' The backtest dates are clamped into the DP. Example: NumRec 500, nBegBT 450 and nLenBT
      ' 100 give an end index of 549, so the date of record 499 is used.
      If nLenBT > 0 AndAlso oDP.NumRec > 0 Then
        If nBegBT >= 0 And nBegBT < oDP.NumRec Then
          tStats.dBTBeginDate = oDP.Date(nBegBT)
        ElseIf nBegBT < 0 Then
          tStats.dBTBeginDate = oDP.Date(0)
        ElseIf nBegBT >= oDP.NumRec Then
          tStats.dBTBeginDate = oDP.Date(oDP.NumRec - 1)
        End If

        If nBegBT + nLenBT - 1 >= 0 AndAlso nBegBT + nLenBT - 1 < oDP.NumRec Then
          tStats.dBTEndDate = oDP.Date(nBegBT + nLenBT - 1)
        ElseIf nBegBT + nLenBT - 1 < 0 Then
          tStats.dBTEndDate = oDP.Date(0)
        ElseIf nBegBT + nLenBT - 1 >= oDP.NumRec Then
          tStats.dBTEndDate = oDP.Date(oDP.NumRec - 1)
        End If
      End If

      'Verify the parameters
      If nRec < 0 Or nRec >= oDP.NumRec Then Exit Sub
      ' ATR is set before the signal checks, so it is filled whenever nRec is in range.
      tStats.fATR = oDP.ATR(nRec)
      If tVoteLine.nNumSignals = 0 Then Exit Sub

      'Verify if signals are within range
      For nI = tVoteLine.nNumSignals - 1 To 0 Step -1
        ' A For loop with Step -1 that runs to the end leaves nI at -1. That value is the
        ' not-found case tested next.
        If tVoteLine.anRec(nI) <= nRec Then Exit For
      Next nI
      If nI < 0 Then Exit Sub

      ' Signal stats come before profit stats. The profit branch with orders passes tStats to
      ' the order conversion.
      CalcSignalStats(oDP, nRec, bAllStrategies, tStats)

      'The profit stats are re-calculated here with the value of each track
      CalcProfitStats(oDP, oSymbol, oProfitData, nBegBT, nLenBT, nBegFT, nLenFT, tAnalyzeSettings)
    End Sub

    '**********************************************************************************
    'Description : Calculate the signal stats 
    'Parameters  : oDP           (i) pointer to object of the base DP class
    '              nRec         (i) DP record index
    '              bAllStrategies (i) when false the strategy statistics are for orders
    '                           and not for signals
    '**********************************************************************************
    Public Sub CalcSignalStats(ByVal oDP As COTDPBase, ByVal nRec As Integer, _
                  ByVal bAllStrategies As Boolean, ByRef tStats As TSTATS)
      ' sig starts as SIG_NONETRIGGERED and strategy as empty. Every early exit below leaves
      ' these values.
      tStats.sig = SIG_NONETRIGGERED
      tStats.sStrategy = ""
      Dim bLastSignal As Boolean
      Dim nCutOff As Short
      Dim nOrder As Integer
      Dim nSigRec As Integer
      Dim nI As Integer

      ' nI has not been assigned yet, so this tests the first vote-line record. The Length test
      ' runs first through AndAlso, so an empty anRec is never indexed.
      If Not bAllStrategies AndAlso Not (aoOrders Is Nothing) AndAlso tVoteLine.anRec.Length > 0 AndAlso tVoteLine.anRec(nI) > 0 Then
        'For the latest order (including the virtual one) find the fulcrum signal
        nOrder = FindOrder(nRec, nRec)
        ' Fulcrum is only set while nRec lies in the order's fulcrum window, and before its
        ' signal entry when it has one.
        If nOrder >= 0 AndAlso nRec >= aoOrders(nOrder).nFulcrumRec AndAlso nRec <= aoOrders(nOrder).nFulcrumEndRec Then
          If aoOrders(nOrder).nSigEntryRec = 0 OrElse nRec < aoOrders(nOrder).nSigEntryRec Then
            tStats.Fulcrum = CShort(aoOrders(nOrder).nFulcrumDirection)
          End If
        End If
      End If

      'Verify the parameters
      If tVoteLine.nNumSignals = 0 Then Exit Sub
      If nRec < 0 Or nRec >= oDP.NumRec Then Exit Sub

      'Verify if signals are within range
      For nI = tVoteLine.nNumSignals - 1 To 0 Step -1
        If tVoteLine.anRec(nI) <= nRec Then Exit For
      Next nI
      If nI < 0 Then Exit Sub

      ' The order is looked up from the record of the last vote-line signal at or before nRec,
      ' not from nRec itself.
      nOrder = FindOrder(tVoteLine.anRec(nI), nRec)

      'Figure out if the signal is under elimination
      If (goGlobals.Mode = enuMode.GAME_MODE Or goGlobals.Mode = enuMode.LAB_MODE) AndAlso _
          nOrder >= 0 AndAlso Not aoOrders(nOrder).bMechanical Then

        ' A signal counts as the last one when its order is the final order, or when the next
        ' order's signal entry is not before nRec.
        If nOrder = nNumOrders - 1 Then
          bLastSignal = True
        Else
          bLastSignal = (aoOrders(nOrder + 1).nSigEntryRec >= nRec)
        End If

        If bLastSignal Then
          ' The pivot type is chosen from the order direction. If the pivot record is at or
          ' after the order's signal exit, the signal is no longer the last one.
          nSigRec = oDP.GetPivotPointForDate(oDP.Date(nRec), CType(IIf(aoOrders(nOrder).bLong, enuPivotPointType.PIVOT_TOP, enuPivotPointType.PIVOT_BOTTOM), enuPivotPointType))
          If nSigRec >= aoOrders(nOrder).nSigExitRec Then
            bLastSignal = False
          End If
        End If

        If bLastSignal Then
          ' Walks back from nI to the latest vote-line signal with 247303 bits that is not
          ' before the order's signal entry. With none, the stats stay untriggered.
          For nI = nI To 0 Step -1
            If tVoteLine.anRec(nI) < aoOrders(nOrder).nSigEntryRec Then
              nI = -1
              Exit For
            End If
            If (tVoteLine.anSig(nI) And 247303L) <> 0 Then
              Exit For
            End If
          Next nI
          If nI < 0 Then Exit Sub
        End If
      End If

      If nOrder >= 0 Then
        tVoteLine.CalcSignalStats(nRec, nI, bAllStrategies, bLastSignal, aoOrders(nOrder), tStats)
      Else
        tVoteLine.CalcSignalStats(nRec, nI, bAllStrategies, bLastSignal, New COrderStrategy, tStats)
      End If

      'Copy the order specific statistics to the data structure
      nCutOff = tStats.nAdvCutoff
      ' ADV and cutoff are only reported when an order was found. The cutoff produced by the
      ' vote line is kept through nCutOff.
      tStats.adv = 0
      tStats.nAdvCutoff = 0
      If nOrder >= 0 Then
        tStats.adv = aoOrders(nOrder).nADV
        ' asSources runs in parallel with the vote-line signals, because SetSignalsSource sizes
        ' it to the vote line. A source is used when one exists for signal nI; otherwise the
        ' order's source is used.
        If nNumSources > 0 AndAlso nI < nNumSources Then
          tStats.sStrategy = asSources(nI)
        Else
          tStats.sStrategy = aoOrders(nOrder).sSource
        End If
        tStats.nAdvCutoff = nCutOff
      End If
    End Sub

    '**********************************************************************************
    'Description : Find the latest order that encapsulate this record
    '**********************************************************************************
    Private Function FindOrder(ByVal nRec As Integer, ByVal nMaxRec As Integer) As Integer
      Dim nI As Integer

      ' Searches newest first, so overlapping orders resolve to the latest. A record matches
      ' inside [signal entry, exit], or inside the fulcrum window when nFulcrumRec is positive.
      For nI = nNumOrders - 1 To 0 Step -1
        If nRec >= aoOrders(nI).nSigEntryRec AndAlso nRec <= aoOrders(nI).nExitRec Then
          Return nI
        ElseIf aoOrders(nI).nFulcrumRec > 0 AndAlso nRec >= aoOrders(nI).nFulcrumRec AndAlso nRec <= aoOrders(nI).nFulcrumEndRec Then
          Return nI
        End If
      Next nI

      Return -1
    End Function

    '**********************************************************************************
    'Description : Calculate the profit stats 
    'Parameters  : oDP           (i) pointer to object of the base DP class
    '              nBegBT        (i) begin data of backtest in the DP
    '              nLenBT        (i) length of backtest in the DP
    '              nBegFT        (i) begin data of forward test in the DP
    '              nLenFT        (i) length of forward test in the DP
    'Returns     : nothing
    '**********************************************************************************
    Private Sub CalcProfitStats(ByVal oDP As COTDPBase, ByVal oSymbol As INSSymbol, _
            ByVal oProfitData As IProfitData, ByVal nBegBT As Integer, ByVal nLenBT As Integer, _
            ByVal nBegFT As Integer, ByVal nLenFT As Integer, ByVal tAnalyzeSettings As TypeAnalyzeSettings)
      Dim fStdDev As Single
      Dim fStdDevOOS As Single
      Dim oOrders As COrderData
      Dim oOrg As COrders
      Dim tBT As TypeProfitStats
      Dim tFT As TypeProfitStats

      ' With orders, the figures come from the virtual orders. The True calls fill the bt fields
      ' and the False calls fill the ft fields; otherwise the vote line itself is evaluated over
      ' each range.
      If nNumOrders > 0 Then
        oOrg = New COrders

        tStats.BarsPerYear = oDP.TradePeriodPC.NumBarsPerYear
        oOrders = oOrg.ConvertOrders(oDP, aoOrders, tStats, tAnalyzeSettings)

        oOrg.AddOrderData(oOrders)
        tStats.bthr = CInt(oOrg.AverageHitRate("", True, enuTradeTypes.enuBoth))
        tStats.btapr = (oOrg.AverageAPR("", True, enuTradeTypes.enuBoth))
        tStats.btnp = (oOrg.AverageNetProfitPctSymbol("", True, enuTradeTypes.enuBoth))
        tStats.fBTAvgPerTrade = (oOrg.AverageNetProfitPct("", True, enuTradeTypes.enuBoth))

        tStats.btnl = CShort(oOrg.NumberofTrades("", True, enuTradeTypes.enuLongs))
        tStats.btns = CShort(oOrg.NumberofTrades("", True, enuTradeTypes.enuShorts))
        tStats.btnt = CShort(tStats.btnl + tStats.btns)

        tStats.btpl = CShort(oOrg.ProfitableTrades("", True, enuTradeTypes.enuLongs))
        tStats.btps = CShort(oOrg.ProfitableTrades("", True, enuTradeTypes.enuShorts))
        tStats.btpt = CShort(tStats.btpl + tStats.btps)

        ' Totals are the sums of the long and short counts. CShort overflows above 32767
        ' trades.
        tStats.btsr = CSng(TypeProfitStats.SignificanceRating(CInt(tStats.btnt), CInt(tStats.btpt)))

        tStats.bttdays = CShort(oOrg.NumberOfBarsInTrade("", True, enuTradeTypes.enuBoth))

        fStdDev = oOrg.StandardDeviation("", True, enuTradeTypes.enuBoth)
        If Not fStdDev = 0 Then
          ' z-score = average per trade / standard deviation × √trades. Example: 0.5 / 2 × √16 =
          ' 1.0. It stays 0 when the deviation is 0.
          tStats.btzs = CSng(tStats.fBTAvgPerTrade / fStdDev * Math.Sqrt(tStats.btnt))
        End If

        tStats.fthr = CInt(oOrg.AverageHitRate("", False, enuTradeTypes.enuBoth))
        tStats.ftapr = (oOrg.AverageAPR("", False, enuTradeTypes.enuBoth))
        tStats.ftnp = (oOrg.AverageNetProfitPctSymbol("", False, enuTradeTypes.enuBoth))
        tStats.fFTAvgPerTrade = (oOrg.AverageNetProfitPct("", False, enuTradeTypes.enuBoth))

        tStats.ftnl = CShort(oOrg.NumberofTrades("", False, enuTradeTypes.enuLongs))
        tStats.ftns = CShort(oOrg.NumberofTrades("", False, enuTradeTypes.enuShorts))
        tStats.ftnt = CShort(tStats.ftnl + tStats.ftns)

        tStats.ftpl = CShort(oOrg.ProfitableTrades("", False, enuTradeTypes.enuLongs))
        tStats.ftps = CShort(oOrg.ProfitableTrades("", False, enuTradeTypes.enuShorts))
        tStats.ftpt = CShort(tStats.ftpl + tStats.ftps)

        tStats.ftsr = CSng(TypeProfitStats.SignificanceRating(CInt(tStats.ftnt), CInt(tStats.ftpt)))

        tStats.fttdays = CShort(oOrg.NumberOfBarsInTrade("", False, enuTradeTypes.enuBoth))

        fStdDevOOS = oOrg.StandardDeviation("", False, enuTradeTypes.enuBoth)
        If Not fStdDevOOS = 0 Then
          tStats.ftzs = CSng(tStats.fFTAvgPerTrade / fStdDevOOS * Math.Sqrt(tStats.ftnt))
        End If

        tStats.BarsPerYear = oDP.TradePeriodPC.NumBarsPerYear
        oOrders.SetBTStats(tStats)

        oOrg.Dispose()
      Else
        tVoteLine.CalcProfitInRange(oDP, oSymbol, oProfitData, nBegBT, nLenBT, tBT)
        tVoteLine.CalcProfitInRange(oDP, oSymbol, oProfitData, nBegFT, nLenFT, tFT)

        tStats.bthr = tBT.nHitRate
        tStats.btsr = tBT.fSignificanceRating
        tStats.btapr = tBT.fAPR
        tStats.btnp = tBT.fTotalNet
        tStats.fBTAvgPerTrade = tBT.fAvgPerTrade
        tStats.btnl = tBT.nNumLongs
        tStats.btns = tBT.nNumShorts
        tStats.btnt = CShort(tBT.nNumLongs + tBT.nNumShorts)
        tStats.btpl = tBT.nNumProfLongs
        tStats.btps = tBT.nNumProfShorts
        tStats.btpt = CShort(tBT.nNumProfLongs + tBT.nNumProfShorts)
        tStats.bttdays = tBT.nDaysInTrade

        tStats.fthr = tFT.nHitRate
        tStats.ftsr = tFT.fSignificanceRating
        tStats.ftapr = tFT.fAPR
        tStats.ftnp = tFT.fTotalNet
        tStats.fFTAvgPerTrade = tFT.fAvgPerTrade
        tStats.ftnl = tFT.nNumLongs
        tStats.ftns = tFT.nNumShorts
        tStats.ftnt = CShort(tFT.nNumLongs + tFT.nNumShorts)
        tStats.ftpl = tFT.nNumProfLongs
        tStats.ftps = tFT.nNumProfShorts
        tStats.ftpt = CShort(tFT.nNumProfLongs + tFT.nNumProfShorts)
        tStats.fttdays = tFT.nDaysInTrade

        tStats.BarsPerYear = oDP.TradePeriodPC.NumBarsPerYear
      End If
    End Sub

#Region "Compare function"

    '**********************************************************************************
    'Description : Compare the signals object with another TypeSignals object
    'Returns     : 0    if both objects are equal,
    '               -1  if source is less than destination
    '               1   if source is larger than destination
    '**********************************************************************************
    Public Function CompareTo(ByVal oObj As Object) As Integer Implements System.IComparable.CompareTo
      If oObj Is Nothing Then Return 1
      If Not TypeOf oObj Is TypeSignals Then
        Throw New ArgumentException("Invalid object type (!=TypeSignals).", oObj.ToString())
      End If
      ' Orders, sources and stats are not compared.
      Dim retVal As Integer
      Dim tSignals As TypeSignals = DirectCast(oObj, TypeSignals)

      'All fields are important manipulate that
      retVal = nPeriodicity.CompareTo(tSignals.nPeriodicity)
      If retVal <> 0 Then Return retVal

      'All fields are important manipulate that
      retVal = nCompression.CompareTo(tSignals.nCompression)
      If retVal <> 0 Then Return retVal

      'All fields are important manipulate that
      retVal = nNumTracks.CompareTo(tSignals.nNumTracks)
      If retVal <> 0 Then Return retVal
      For i As Integer = 0 To nNumTracks - 1
        retVal = atTracks(i).CompareTo(tSignals.atTracks(i))
        If retVal <> 0 Then Return retVal
      Next i

      retVal = tVotedFilter.CompareTo(tSignals.tVotedFilter)
      If retVal <> 0 Then Return retVal

      'All fields are important manipulate that
      retVal = nNumFilters.CompareTo(tSignals.nNumFilters)
      If retVal <> 0 Then Return retVal
      For i As Integer = 0 To nNumFilters - 1
        retVal = atFilters(i).CompareTo(tSignals.atFilters(i))
        If retVal <> 0 Then Return retVal
      Next i

      retVal = tVoteLine.CompareTo(tSignals.tVoteLine)
      If retVal <> 0 Then Return retVal

      ' Scores are compared only when both objects have both arrays.
      If Not (anLongScore Is Nothing Or anShortScore Is Nothing) And Not (tSignals.anLongScore Is Nothing Or tSignals.anShortScore Is Nothing) Then
        retVal = anLongScore.GetLength(0).CompareTo(tSignals.anLongScore.GetLength(0))
        If retVal <> 0 Then Return retVal
        retVal = anShortScore.GetLength(0).CompareTo(tSignals.anShortScore.GetLength(0))
        If retVal <> 0 Then Return retVal
        For i As Integer = 0 To anLongScore.GetLength(0) - 1
          retVal = anLongScore(i).CompareTo(tSignals.anLongScore(i))
          If retVal <> 0 Then Return retVal
        Next i
        For i As Integer = 0 To anShortScore.GetLength(0) - 1
          retVal = anShortScore(i).CompareTo(tSignals.anShortScore(i))
          If retVal <> 0 Then Return retVal
        Next i
      ElseIf Not (anLongScore Is Nothing And anShortScore Is Nothing And (tSignals.anLongScore Is Nothing And tSignals.anShortScore Is Nothing)) Then
        ' Otherwise the side missing a score array orders first. Nothing and an empty array are
        ' not equal.
        If tSignals.anLongScore Is Nothing Or tSignals.anShortScore Is Nothing Then
          Return 1
        Else
          Return -1
        End If
      End If

      Return 0
    End Function
#End Region

    '**********************************************************************************
    'Description : Store the class data to disk
    'Parameters  : oBin           (i) the binary writer where the data will be stored
    'Returns     : nothing
    '**********************************************************************************
    Public Sub ToBinary(ByVal oBin As BinaryWriter, ByVal bVoteLine As Boolean, _
          ByVal bSystemTracks As Boolean, ByVal bVotedFilter As Boolean, _
          ByVal bFilterTracks As Boolean, ByVal bScores As Boolean)
      ' Layout: Int16 periodicity and compression, then sections gated by the flags. The reader
      ' must use the same flags in the same order.
      Dim nI As Integer

      'The periodicity
      oBin.Write(CShort(nPeriodicity))
      oBin.Write(nCompression)

      'The voteline
      If bVoteLine Then
        'The signals
        tVoteLine.ToBinary(oBin)

        'The sources
        oBin.Write(nNumSources)
        For nI = 0 To nNumSources - 1
          StringToBinary(asSources(nI), oBin)
        Next nI

        'The orders
        oBin.Write(nNumOrders)
        For nI = 0 To nNumOrders - 1
          aoOrders(nI).ToBinary(oBin)
        Next nI

        'The tracks
        If bSystemTracks Then
          ' Tracks are written only inside the vote-line section, so bSystemTracks has no effect
          ' without bVoteLine. nNumTracks is written as Int16.
          oBin.Write(nNumTracks)
          For nI = 0 To nNumTracks - 1
            atTracks(nI).ToBinary(oBin)
          Next nI
        End If
      End If

      'The voted filter
      If bVotedFilter Then
        tVotedFilter.ToBinary(oBin)

        'The filters themselfs
        If bFilterTracks Then
          ' The filter count is written as Int16.
          oBin.Write(nNumFilters)
          For nI = 0 To nNumFilters - 1
            atFilters(nI).ToBinary(oBin)
          Next nI
        End If
      End If

      'The scores
      If bScores Then
        'The score arrays
        oBin.Write(anLongScore.Length)
        ' With bScores set, both score arrays must exist. Each is written as an Int32 length
        ' followed by Int16 values.
        For nI = 0 To anLongScore.Length - 1
          oBin.Write(anLongScore(nI))
        Next nI
        oBin.Write(anShortScore.Length)
        For nI = 0 To anShortScore.Length - 1
          oBin.Write(anShortScore(nI))
        Next nI
      End If
    End Sub
  End Class


  '**********************************************************************************
  'Description : individual track stuctures
  'Members     : sSystem        the name of the system
  '              bPassed        system passed
  '              bForced        system is forced in the vote
  '              nPeriodicity   the signals periodicity
  '              nCompression   the signals compression
  '              nDataPeriodicity   the signals data periodicity
  '              nDataCompression   the signals data compression
  '              nNumSignals    number of signals
  '              anSig          array of signals
  '              anRec          array of records for which the signals appear
  '              tStats         System statistics
  '**********************************************************************************
  Friend Structure TypeTrack
    Implements IComparable

    ''' <summary>
    ''' A structure: copies share the anSig and anRec arrays and the dictionary, and only CopyTo
    ''' duplicates them.
    ''' </summary>
    Public sSystem As String
    Public bPassed As Boolean
    Public bForced As Boolean
    Public nPeriodicity As enuPeriodicity
    Public nCompression As Short
    Public nDataPeriodicity As enuPeriodicity
    Public nDataCompression As Short
    Public nColor As Integer
    Public nNumSignals As Integer
    Public anSig() As Integer
    Public anRec() As Integer
    Public tStats As TypeSysStats
    ''' <summary>
    ''' Keyed by backtest end date, and each value's dBTEndDate must equal its key.
    ''' </summary>
    Public colDynamicStats As Dictionary(Of Date, TypeSysStats)

    '**********************************************************************************
    'Description : First constructor
    'Parameters  : sSystem         (i) the system name
    '              bPassed         the vote passed for the indicated system
    '              bForced         the vote was forced for the indicated system
    '              nPeriodicity   (i) the signals periodicity
    '              nCompression   (i) the signals compression
    '              nNumSignals     (i) number of signals
    '              anSig           (i) array of signals
    '              anRec           (i) array of records for which the signals appear
    '              nColor          (i) the indicated track color
    '**********************************************************************************
    Public Sub New(ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, _
              ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
              ByVal nNumSignals As Integer, ByVal anSig() As Integer, ByVal anRec() As Integer, _
              ByVal nColor As Integer)
      Me.sSystem = sSystem
      Me.nPeriodicity = nPeriodicity
      Me.nCompression = nCompression
      ' The data timeframe starts equal to the signal timeframe. Convert later sets it from the
      ' source DP.
      nDataPeriodicity = nPeriodicity
      nDataCompression = nCompression
      colDynamicStats = New Dictionary(Of Date, TypeSysStats)
      Update(bPassed, bForced, nNumSignals, anSig, anRec, nColor)
    End Sub

    '**********************************************************************************
    'Description : Second constructor
    'Parameters  : sSystem         (i) the system name
    '              bPassed         the vote passed for the indicated system
    '              bForced         the vote was forced for the indicated system
    '              nPeriodicity   (i) the signals periodicity
    '              nCompression   (i) the signals compression
    '              nStartRec       (i) the starting record for which to process
    '              nNumRec         (i) number of DP records to process
    '              anSig           (i) array of signals
    '              nColor          (i) the indicated track color
    '**********************************************************************************
    Public Sub New(ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, _
              ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
              ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal anSig() As Integer, _
              ByVal nColor As Integer)

      Me.sSystem = sSystem
      Me.nPeriodicity = nPeriodicity
      Me.nCompression = nCompression
      nDataPeriodicity = nPeriodicity
      nDataCompression = nCompression
      colDynamicStats = New Dictionary(Of Date, TypeSysStats)
      Update(bPassed, bForced, nStartRec, nNumRec, anSig, nColor)
    End Sub

    '**********************************************************************************
    'Description : Third constructor - initialize the interim track with a track in the
    '              multi-track voting engine
    'Parameters  : oSignals       (i) the voting engine multi-track object
    '              oPeriod        (i) the periodicity and compression of interest
    '              nIndex         (i) index to the system of interest
    '              dBTEndDate     (i) backtest end date
    'Returns     : nothing
    '**********************************************************************************
    Public Sub New(ByVal oSignals As CVotingSignalsBase, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByVal oPeriod As CPeriod)
      Dim anSig() As Integer
      Dim anRec() As Integer
      Dim bPassed As Boolean
      Dim bForced As Boolean
      Dim nNumSig As Integer
      Dim nSysCompression As Short
      Dim nSysPeriodicity As enuPeriodicity
      Dim nColor As Integer
      Dim sSysName As String

      nNumSig = oSignals.TrackSignals(oPeriod.Periodicity, oPeriod.Compression, nIndex, sSysName, bPassed, bForced, nSysPeriodicity, nSysCompression, anSig, anRec, nColor)
      ' The dynamic stats are seeded with the one entry for dBTEndDate.
      oSignals.TrackStatistics(oPeriod.Periodicity, oPeriod.Compression, nIndex, dBTEndDate, tStats)
      colDynamicStats = New Dictionary(Of Date, TypeSysStats)
      colDynamicStats.Add(dBTEndDate, tStats)
      Me.sSystem = sSysName
      Me.nPeriodicity = nSysPeriodicity
      Me.nCompression = nSysCompression
      nDataPeriodicity = nSysPeriodicity
      nDataCompression = nSysCompression
      Me.bPassed = bPassed
      Me.bForced = bForced
      Me.nNumSignals = nNumSig
      Me.anSig = anSig
      Me.anRec = anRec
      Me.nColor = nColor
    End Sub

    '**********************************************************************************
    'Description : Fourth constructor - initialize the interim track with the vote line
    '              of the multi-track voting engine
    'Parameters  : oSignals        (i) the voting engine multi-track object
    '              oPeriod         (i) the periodicity and compression of interest
    '              anLongScore     (io) return the record long strenght scores.
    '              anShortScore    (io) return the record short strenght scores.
    'Returns     : nothing
    '**********************************************************************************
    Public Sub New(ByVal oSignals As CVotingSignalsBase, ByVal oPeriod As CPeriod, _
                   ByRef anLongScore() As Integer, ByRef anShortScore() As Integer)
      Dim nNumRec As Integer
      Dim anRec() As Integer
      Dim aSig() As Integer
      Dim anLongScoreTempo() As Short
      Dim anShortScoreTemp() As Short

      ' The name is the signals' unique id, and both flags start False.
      nNumRec = oSignals.VotedSignals(oPeriod.Periodicity, oPeriod.Compression, aSig, anRec, anLongScoreTempo, anShortScoreTemp)

      colDynamicStats = New Dictionary(Of Date, TypeSysStats)
      Me.sSystem = oSignals.UniqueID
      Me.nPeriodicity = oPeriod.Periodicity
      Me.nCompression = oPeriod.Compression
      nDataPeriodicity = oPeriod.Periodicity
      nDataCompression = oPeriod.Compression
      bPassed = False
      bForced = False
      Me.nNumSignals = nNumRec
      Me.anSig = aSig
      Me.anRec = anRec
      ReDim anLongScore(anLongScoreTempo.GetLength(0))
      anLongScoreTempo.CopyTo(anLongScore, 0)
      ReDim anShortScore(anShortScoreTemp.GetLength(0))
      anShortScoreTemp.CopyTo(anShortScore, 0)
      nColor = 0
    End Sub

    '**********************************************************************************
    'Description : The constructor that reads the class from the disk
    'Parameters  : oBinReader     (i) the binary reader from where the data is retreieved
    'Returns     : nothing
    '**********************************************************************************
    Public Sub New(ByVal oBinReader As BinaryReader)
      FromBinary(oBinReader)
    End Sub

    '**********************************************************************************
    'Description : Copy an interim signals object into an equivalent object
    'Parameters  : tTrack  (o) destination object
    'Returns     : nothing
    '**********************************************************************************
    Public Sub CopyTo(ByRef tTrack As TypeTrack)
      Dim tSysStats As TypeSysStats

      tTrack.sSystem = sSystem
      tTrack.bPassed = bPassed
      tTrack.nPeriodicity = nPeriodicity
      tTrack.nCompression = nCompression
      tTrack.nDataPeriodicity = nDataPeriodicity
      tTrack.nDataCompression = nDataCompression
      tTrack.nColor = nColor
      tTrack.nNumSignals = nNumSignals
      tTrack.tStats = tStats
      ' Rekeyed from each value's dBTEndDate.
      tTrack.colDynamicStats = New Dictionary(Of Date, TypeSysStats)(colDynamicStats.Count)
      For Each tSysStats In colDynamicStats.Values
        tTrack.colDynamicStats.Add(tSysStats.dBTEndDate, tSysStats)
      Next tSysStats
      ' The arrays are copied, not shared. bForced is not copied.
      ReDim tTrack.anSig(tTrack.nNumSignals - 1)
      Me.anSig.CopyTo(tTrack.anSig, 0)
      ReDim tTrack.anRec(tTrack.nNumSignals - 1)
      Me.anRec.CopyTo(tTrack.anRec, 0)
    End Sub

    '**********************************************************************************
    'Description : Merge two TypeTracks object. This procedure was inspired by a line
    '              clip.
    'Parameters  : tSourceTrack the source track
    '              nStartRec starting record of the source track
    '              nEndRec ending record of the source track
    '              bOverwriteEntireSection if TRUE ovewrite will be absolute
    '                else the signals and system start date means something
    '              bVoteLine TRUE if the track is vote line
    '              nSrcStartRec the starting record of re-alignment in the source track
    '              nDstStartRec the starting record of re-alignment in the destination
    '                            track
    '**********************************************************************************
    Public Sub Merge(ByVal tSourceTrack As TypeTrack, ByVal nStartRec As Integer, _
          ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean, _
          ByVal bVoteLine As Boolean, ByRef nSrcStartRec As Integer, ByRef nDstStartRec As Integer)
      ' Splices the source track into this track from nStartRec onwards. Destination signals
      ' before the splice point stay; the source tail from its first signed signal at or after
      ' nStartRec replaces the rest. nSrcStartRec and nDstStartRec both start as -1 and keep
      ' that value when nothing is appended. Example: destination records 2, 8, 15, 30, source
      ' records 3, 12, 25, nStartRec 10 and no exit bits on record 15. The destination splice
      ' index is 2 and the source index is 1. The result is 2, 8, 12, 25, with nSrcStartRec 12
      ' and nDstStartRec 15.
      Dim nPreviousEntry As Integer
      Dim nIncrementDest As Integer
      Dim nIndexLastDst As Integer
      Dim nPreviousExit As Integer
      Dim nIndexSrc As Integer
      Dim nI As Integer
      Dim tSysStats As TypeSysStats

      'Reset the start indexes and the output values
      nIndexSrc = -1
      nPreviousExit = -1
      nIndexLastDst = -1
      nSrcStartRec = -1
      nDstStartRec = -1

      ' Source dynamic stats replace any entry with the same backtest end date. The remove comes
      ' first because Dictionary.Add throws on a duplicate key.
      If Not (tSourceTrack.colDynamicStats Is Nothing) Then
        For Each tSysStats In tSourceTrack.colDynamicStats.Values
          If Me.colDynamicStats.ContainsKey(tSysStats.dBTEndDate) Then
            Me.colDynamicStats.Remove(tSysStats.dBTEndDate)
          End If
          Me.colDynamicStats.Add(tSysStats.dBTEndDate, tSysStats)
        Next tSysStats
      End If

      'Figure out if the orders need a close out
      For nI = 0 To nNumSignals - 1
        ' nPreviousExit is the record of the last destination signal holding any of these bits.
        ' It only covers signals up to the splice point, because the loop stops there. When all
        ' 496 bits are set it moves one record later, so a source entry on the exit bar itself
        ' is rejected.
        If (anSig(nI) And 786928) <> 0 Then
          nPreviousExit = anRec(nI)
          'An order is closed.
          If (anSig(nI) And 496) = 496 Then
            nPreviousExit = nPreviousExit + 1
          End If
        End If

        'Locate the signal that is starting the section and remove it from the destinantion
        If anRec(nI) >= nStartRec AndAlso PureSigSign(anSig(nI)) <> enuSigSign.enuNone Then
          ' The splice signal is the first one at or after nStartRec with a non-zero pure sign.
          ' If it carries 496 bits, they are masked off, the splice moves one slot later and the
          ' following signal is zeroed. Otherwise the splice is at the signal itself.
          If (anSig(nI) And 496) <> 0 Then
            anSig(nI) = anSig(nI) And -6503952    'Remove all exits
            nIndexLastDst = nI + 1
            ' When the masked signal is the last one there is no following slot, so
            ' nIndexLastDst equals nNumSignals and later code appends after it.
            If nIndexLastDst >= nNumSignals Then
              Exit For
            End If
            anSig(nIndexLastDst) = 0  'Remove all tracks
          Else
            nIndexLastDst = nI
          End If
          Exit For
        End If
      Next nI
      ' Finds where the source tail starts. It must be signed, be at or after nStartRec and,
      ' when a destination exit exists, not be before nPreviousExit.
      For nI = 0 To tSourceTrack.nNumSignals - 1
        If tSourceTrack.anRec(nI) >= nStartRec AndAlso PureSigSign(tSourceTrack.anSig(nI)) <> enuSigSign.enuNone Then
          ' VB evaluates And before OrElse, so this reads (nIndexLastDst <= 0 And nPreviousExit
          ' < 0) OrElse record >= nPreviousExit.
          If nIndexLastDst <= 0 And nPreviousExit < 0 OrElse tSourceTrack.anRec(nI) >= nPreviousExit Then
            nIndexSrc = nI
            Exit For
          End If
        End If
      Next nI

      'Now check the destination track. If nStartRec is not found then exit positions
      If nIndexSrc < 0 Then
        ' With no usable source tail, the destination is cut at the splice point. The splice
        ' signal is kept, with the bits of this mask cleared, only if anything is left of it.
        ' Otherwise it is dropped as well.
        If nIndexLastDst >= 0 And nIndexLastDst < nNumSignals Then
          anSig(nIndexLastDst) = anSig(nIndexLastDst) And -259210768    'Remove all exit signaures in the destination
          If anSig(nIndexLastDst) <> 0 Then
            nNumSignals = nIndexLastDst + 1
          Else
            nNumSignals = nIndexLastDst
          End If
          ReDim Preserve anRec(nNumSignals - 1)
          ReDim Preserve anSig(nNumSignals - 1)
        ElseIf nNumSignals > 0 AndAlso (anSig(nNumSignals - 1) And 1048576) <> 0 Then
          nNumSignals = nNumSignals - 1
          ReDim Preserve anRec(nNumSignals - 1)
          ReDim Preserve anSig(nNumSignals - 1)
        End If

        ' Reports the last surviving destination record so the caller can realign. The source
        ' start stays -1 because nothing was copied.
        nSrcStartRec = -1
        If nNumSignals > 0 Then
          nDstStartRec = anRec(nNumSignals - 1)
        Else
          nDstStartRec = -1
        End If
        Exit Sub
      End If

      'There are few scenarios. The regular is when the dest doe have some signals that overlap the
      '     source signals. Need to eliminate all signals with records bigger then the source and equal
      '     to the destination and append the signals
      '     If the source record is not in the destination then we need to eliminate the position that
      '     overlaps with the source
      For nI = nIndexLastDst - 1 To 0 Step -1
        ' If an earlier destination signal sits on the same record as the source start, the
        ' splice moves back to it, so the source signal overwrites that record instead of
        ' duplicating it.
        If anRec(nI) = tSourceTrack.anRec(nIndexSrc) Then
          nIndexLastDst = nI
          Exit For
        End If
      Next nI
      ' tSourceTrack is passed ByVal, but its anSig array is a shared reference. Masking this
      ' element therefore also changes the caller's source track.
      tSourceTrack.anSig(nIndexSrc) = tSourceTrack.anSig(nIndexSrc) And -252447217

      'Locate the record from which we append the new tracks
      If nIndexLastDst < 0 Then
        ' With no destination splice found, the tail is appended. If the last destination signal
        ' is on the same record as the source start, that last signal is overwritten instead.
        If nNumSignals > 0 AndAlso anRec(nNumSignals - 1) = tSourceTrack.anRec(nIndexSrc) Then
          nIndexLastDst = nNumSignals - 1
        Else
          nIndexLastDst = nNumSignals
        End If
      Else
        If nIndexLastDst < nNumSignals AndAlso anRec(nIndexLastDst) <> tSourceTrack.anRec(nIndexSrc) Then
          anSig(nIndexLastDst) = anSig(nIndexLastDst) And -6503952   'Remove all exit signaures in the destination
        End If
      End If

      ' The new length is the kept destination prefix plus the source tail. ReDim Preserve keeps
      ' the prefix, and when the track shrinks the dropped slots are discarded.
      nIncrementDest = tSourceTrack.nNumSignals - nIndexSrc
      If nIndexLastDst + nIncrementDest <> nNumSignals Then
        nNumSignals = nIndexLastDst + nIncrementDest
        ReDim Preserve anRec(nNumSignals - 1)
        ReDim Preserve anSig(nNumSignals - 1)
      End If

      If nIncrementDest <= 0 Then Exit Sub

      ' A destination entry on the same record as the source start is OR-ed with it so neither
      ' side's bits are lost. This is only done when the splice is past index 0 and inside the
      ' array.
      If nIndexLastDst > 0 And nIndexLastDst < nNumSignals Then
        If tSourceTrack.anRec(nIndexSrc) = anRec(nIndexLastDst) Then
          nPreviousEntry = anSig(nIndexLastDst) Or tSourceTrack.anSig(nIndexSrc)
        Else
          nPreviousEntry = 0
        End If
      End If

      ' nDstStartRec is read before the copy, so it is the destination record that was at the
      ' splice slot, not the copied source record.
      nSrcStartRec = tSourceTrack.anRec(nIndexSrc)
      nDstStartRec = anRec(nIndexLastDst)
      ' The record and signal arrays are copied in parallel, so they stay index-aligned and
      ' ascending by record.
      System.Array.Copy(tSourceTrack.anRec, nIndexSrc, anRec, nIndexLastDst, nIncrementDest)
      System.Array.Copy(tSourceTrack.anSig, nIndexSrc, anSig, nIndexLastDst, nIncrementDest)

      'Make sure that the open officially becomes a position
      If nPreviousEntry <> 0 Then
        anSig(nIndexLastDst) = nPreviousEntry
      End If
    End Sub

#Region "Update Functions"

    '**********************************************************************************
    'Description : Update the track contents. This routine is used to
    '              Assign the signals values found in the voteline to the interim
    '              tracks. This esentially copy all possible signals into the
    '              new interim tracks.
    'Parameters  : bPassed          (i) the vote passed for the indicated system
    '              bForced          (i) the vote was forced for the indicated system
    '              nNumSignals      (i) number of signals
    '              anSig            (i) array of signals
    '              anRec            (i) records in which entry/exit occurs
    '              nColor           (i) track color
    'Returns     : nothing
    '**********************************************************************************
    Public Sub Update(ByVal bPassed As Boolean, ByVal bForced As Boolean, _
            ByVal nNumSignals As Integer, ByVal anSig() As Integer, ByVal anRec() As Integer, _
            ByVal nColor As Integer)
      Me.bPassed = bPassed
      Me.bForced = bForced
      Me.nColor = nColor
      Me.nNumSignals = nNumSignals
      ' The arrays are copied, so the caller's arrays are not shared. A count of 0 leaves empty
      ' arrays.
      ReDim Me.anSig(nNumSignals - 1)
      ReDim Me.anRec(nNumSignals - 1)
      If nNumSignals > 0 Then
        System.Array.Copy(anSig, Me.anSig, nNumSignals)
        System.Array.Copy(anRec, Me.anRec, nNumSignals)
      End If
    End Sub

    '**********************************************************************************
    'Description : Based on the low record and number of records collect the
    '              signals starting from lowrecord for a given number of DP records
    '              together with the DP records where the signal is present.
    'Parameters  : bPassed          (i) the vote passed for the indicated system 
    '              bForced          (i) the vote was forced for the indicated system
    '              nStartRec       (i) the starting record for which to process
    '              nNumRec         (i) number of DP records to process
    '              anSig            (i) array of signals
    '              nColor           (i) track color
    'Returns     : nothing
    '**********************************************************************************
    Public Sub Update(ByVal bPassed As Boolean, ByVal bForced As Boolean, _
            ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
            ByVal anSig() As Integer, ByVal nColor As Integer)
      Me.bPassed = bPassed
      Me.bForced = bForced
      Me.nColor = nColor
      ' anRec here is the field, since this overload has no anRec parameter.
      ReDim Me.anSig(nNumRec - 1)
      ReDim anRec(nNumRec - 1)
      nNumSignals = 0
      Dim val As Integer

      ' Keeps non-zero values with their indexes as records. Example: start 10 with values 0, 3,
      ' 0, 0, 7 gives signals 3, 7 on records 11 and 14.
      For i As Integer = nStartRec To nStartRec + nNumRec - 1
        val = CInt(anSig.GetValue(i))
        If val <> 0 Then
          Me.anSig(nNumSignals) = val
          anRec(nNumSignals) = i
          nNumSignals = nNumSignals + 1
        End If
      Next i
      ' With no signal found, both arrays become empty.
      ReDim Preserve Me.anSig(nNumSignals - 1)
      ReDim Preserve anRec(nNumSignals - 1)
    End Sub

    '**********************************************************************************
    'Description : Based on the low record and number of records return the signals
    '              starting from lowrecord for a given number of DP records in an
    '              array indexed by DP record.
    'Parameters  : nStartRec       (i) the starting record for which to process
    '              nNumRec         (i) number of DP records to process
    '              anSig           (o) array of signals
    'Returns     : the number of DP records
    '**********************************************************************************
    Public Function GetSignalsRange(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
            ByRef anSig() As Integer) As Integer
      Dim anSignals() As Integer
      Dim nI As Integer
      Dim bFound As Boolean

      ' A dense array indexed by DP record. Records before nStartRec stay 0.
      ReDim anSignals(nStartRec + nNumRec - 1)
      For nI = 0 To nNumSignals - 1
        If anRec(nI) >= nStartRec And anRec(nI) < nStartRec + nNumRec Then
          anSignals(anRec(nI)) = Me.anSig(nI)
          bFound = True
        End If
      Next nI

      ' When nothing is found, anSig is not assigned, so the caller's array is unchanged.
      If Not bFound Then
        ReDim anSignals(-1)
        Return 0
      Else
        anSig = anSignals
        Return nStartRec + nNumRec
      End If
    End Function
#End Region

#Region "Conversion Function"

    '**********************************************************************************
    'Description : Convert signals from one frequency to another
    'Parameters  : oDPFrom converting from DP
    '              oDPTo converting to DP
    '              bPreventCheating true if prevent cheating mode is set
    '              bSignalsOnly if true only the signals are converted
    '              nToleranceBefore how many records a signal may be displaced
    '**********************************************************************************
    Public Sub Convert(ByVal oDPFrom As COTDPBase, ByVal oDPTo As COTDPBase, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)
      Dim anRecord() As Integer
      Dim anSignal() As Integer
      Dim bFoundOrder As Boolean
      Dim bExactMatch As Boolean
      Dim bNextBar As Boolean
      Dim dTempDate As Date
      Dim dProxDate As Date
      Dim nI As Integer
      Dim nReversionRec As Integer
      Dim nEntryRec As Integer
      Dim nAction As Integer
      Dim nActionDest As Integer
      Dim nPrevRec As Integer
      Dim nActionRec As Integer
      Dim nRecProx As Integer
      Dim nReversionSig As Integer
      Dim nSig As enuSigSign

      ' The data timeframe is updated before the empty check, so even a track without signals
      ' reports the source DP's timeframe afterwards.
      nDataPeriodicity = oDPFrom.Periodicity
      nDataCompression = oDPFrom.Compression

      If Me.nNumSignals = 0 Then Exit Sub

      ' The output arrays are sized to one slot per destination record. SetSignal never advances
      ' past that because at most one signal is kept per destination record, plus the order
      ' slots below.
      ReDim anSignal(oDPTo.NumRec - 1)
      ReDim anRecord(oDPTo.NumRec - 1)

      nPrevRec = -1
      nReversionRec = -1

      ' Order handling is only switched on when some signal carries 786432 bits. bSignalsOnly
      ' skips that scan, so bFoundOrder stays False.
      If Not bSignalsOnly Then
        For nI = 0 To Me.nNumSignals - 1
          If (Me.anSig(nI) And 786432) <> 0 Then
            bFoundOrder = True
            Exit For
          End If
        Next nI
      End If

      bExactMatch = (oDPFrom.Periodicity = oDPTo.Periodicity AndAlso oDPFrom.Compression = oDPTo.Compression AndAlso _
                     String.Compare(oDPFrom.Symbol, oDPTo.Symbol, True) = 0)
      ' bNextBar is True when the destination timeframe is coarser: a higher periodicity, or the
      ' same periodicity with a larger compression. In that mode a later signal on the same
      ' destination bar replaces the earlier one through SetSignal's bReplace.
      bNextBar = (CInt(oDPTo.Periodicity) > CInt(oDPFrom.Periodicity) OrElse (oDPTo.Periodicity = oDPFrom.Periodicity AndAlso oDPTo.Compression > oDPFrom.Compression))

      For nI = 0 To Me.nNumSignals - 1
        ' A negative ConvertRecord result means the source record has no destination bar, and
        ' the signal is dropped. Signals are only kept while their destination record moves
        ' forward, or stays equal in next-bar mode, so the output stays ascending.
        nActionRec = CStrategyBlockUtils.ConvertRecord(oDPFrom, oDPTo, Me.anRec(nI), bExactMatch, bPreventCheating)
        If nActionRec >= 0 Then
          'If we can push the signal at least so it is gapped by a day from the previous opposite signal
          'then push it. Else skip on it

          If bNextBar Then
            ' nRecProx is the last source record that falls inside the destination bar. Example:
            ' a signal on source record 100 with nRecProx 104 is skipped when nToleranceBefore
            ' is 2 (100 < 102) and kept when it is 4.
            dProxDate = oDPTo.TradePeriodPC.NextTradeDate(oDPTo.Date(nActionRec))
            dTempDate = oDPFrom.TradePeriodPC.PrevTradeDate(dProxDate)
            nRecProx = oDPFrom.FindRecordByDate(dTempDate)
            If nRecProx <> Me.anRec(nI) AndAlso Me.anRec(nI) < nRecProx - nToleranceBefore Then
              Continue For
            End If
          End If

          'If the move of the action record does obscure a previous buy edge then ignore the signal
          'completley otherwise we will change the trading history of the target DP and mis-inform the user
          If nActionRec > nPrevRec OrElse (bNextBar AndAlso nActionRec >= nPrevRec) Then
            ' Signals-only mode reduces each signal to its sign. Sign 1 becomes 1 and any other
            ' non-zero sign becomes 2.
            If bSignalsOnly Then
              nSig = SigSign(Me.anSig(nI))
              If nSig <> enuSigSign.enuNone Then
                SetSignal(anSignal, anRecord, TIIf(nSig = enuSigSign.enuLong, 1, 2), nActionRec, nActionDest, 1, bNextBar)
              End If
            Else
              ' On an exact timeframe and symbol match, or when no order bits were found,
              ' signals are copied unchanged.
              If Not bFoundOrder OrElse bExactMatch Then
                SetSignal(anSignal, anRecord, Me.anSig(nI), nActionRec, nActionDest, 1, bNextBar)
              Else
                ' nEntryRec holds the pending entry signal value, not a record, and
                ' nReversionRec holds its destination record. Same-sign signals that follow are
                ' parked in slots nActionDest+1 onward, and nAction counts them.
                If nEntryRec <> 0 Then
                  If (Me.anSig(nI) And 1835008) <> 0 Then
                    ' On a closing signal, the pending entry is written at slot nActionDest and
                    ' the count is advanced by nAction+1. This steps over the parked slots that
                    ' are already filled. Example: an entry with two parked signals advances the
                    ' count by 3.
                    SetSignal(anSignal, anRecord, nEntryRec, nReversionRec, nActionDest, nAction + 1, bNextBar)
                    If nActionRec > nReversionRec Then
                      SetSignal(anSignal, anRecord, Me.anSig(nI), nActionRec, nActionDest, 1, bNextBar)
                    End If
                    nEntryRec = 0
                    nAction = 0
                  ElseIf Not ((Me.anSig(nI) And 1543) = 0) _
                      And SigSign(nEntryRec) = SigSign(Me.anSig(nI)) Then
                    ' Parked signals are written straight into the arrays without moving
                    ' nActionDest. The later SetSignal call for the entry accounts for them.
                    nAction = nAction + 1
                    anSignal(nActionDest + nAction) = Me.anSig(nI)
                    anRecord(nActionDest + nAction) = nActionRec
                  End If
                End If
                ' Only a signal with 196608 bits opens a new pending entry, and only when none
                ' is pending.
                If nEntryRec = 0 And Not ((Me.anSig(nI) And 196608) = 0) Then
                  nReversionRec = nActionRec
                  nEntryRec = Me.anSig(nI)
                  nAction = 0
                End If
              End If
            End If
            nPrevRec = nActionRec
          End If
        End If
      Next nI

      'The open record is a buy. Make sure that the open record is not discarded
      If Not bExactMatch AndAlso bFoundOrder And nEntryRec <> 0 Then
        ' An entry still pending at the end is flushed so an open position is not lost.
        SetSignal(anSignal, anRecord, nEntryRec, nReversionRec, nActionDest, nAction + 1, bNextBar)
        ' When the source's last signal is on its last record and the entry lands before the
        ' destination's last record, a closing signal is added on the last destination record.
        ' The 65536 bit of the entry picks which of the two values is used.
        If nReversionRec < oDPTo.NumRec - 1 And Me.anRec(nNumSignals - 1) = (oDPFrom.NumRec - 1) Then
          If (nEntryRec And 65536) <> 0 Then
            nReversionSig = 251920880
          Else
            nReversionSig = 252183024
          End If
          SetSignal(anSignal, anRecord, nReversionSig, oDPTo.NumRec - 1, nActionDest, 1, bNextBar)
        End If
      End If

      ' The arrays are trimmed to the number of slots used, and nNumSignals is set to that
      ' count.
      If nActionDest <> anSignal.Length Then
        ReDim Preserve anSignal(nActionDest - 1)
        ReDim Preserve anRecord(nActionDest - 1)
      End If
      Me.nNumSignals = nActionDest
      Me.anSig = anSignal
      Me.anRec = anRecord
    End Sub
#End Region


#Region "Private Stat Calculator Functions "

    '**********************************************************************************
    'Description : Calculate the profit stats 
    'Parameters  : oDP           (i) pointer to object of the base DP class
    '              nStartRec   (i) Beginning record to calculate profit stats
    '              nNumRec     (i) number of DP records to process
    'Returns     : nothing
    '**********************************************************************************
    Public Sub CalcProfitStats(ByVal oDP As COTDPBase, ByVal oSymbol As INSSymbol, _
          ByVal oProfitData As IProfitData, ByVal nStartRec As Integer, ByVal nNumRec As Integer)
      Dim tEmpty As TypeSysStats

      ' resParm survives the reset.
      tEmpty.resParm = tStats.resParm
      tStats = tEmpty

      'Verify if we really need to run stats on this.
      If nNumSignals = 0 Or nNumRec = 0 Then
        ' With no signals or an empty range, the stats stay zeroed.
        Exit Sub
      End If

      Dim tProfitStats As TypeProfitStats
      CalcProfitInRange(oDP, oSymbol, oProfitData, nStartRec, nNumRec, tProfitStats)

      tStats.nl = tProfitStats.nNumLongs
      tStats.pl = tProfitStats.nNumProfLongs
      tStats.lpp = tProfitStats.fLongAPRNet
      tStats.ns = tProfitStats.nNumShorts
      tStats.ps = tProfitStats.nNumProfShorts
      tStats.spp = tProfitStats.fShortAPRNet
      tStats.fNet = tProfitStats.fTotalNet
      tStats.nDaysInMarket = tProfitStats.nDaysInTrade
      tStats.fAPR = tProfitStats.fAPR
      tStats.nHitRate = CShort(tProfitStats.nHitRate)
      tStats.nSigRate = tProfitStats.fSignificanceRating
      tStats.fAvgPerTrade = tProfitStats.fAvgPerTrade
    End Sub

    '**********************************************************************************
    'Description : Calculate the signal stats
    'Parameters  : nDPRec       (i) DP record for which to pick up the stats
    '              nSigRec      (i) record in the vote line that corresponds to the
    '                               this object information
    '              bAllStrategies (i) when FALSE the stats array will reflect the output
    '                               of the strategy/order array.
    '              bIgnoreExits (i) when TRUE the exits of the signal are ignored
    '              oOrder       (i) the order of the signal
    '**********************************************************************************
    Public Sub CalcSignalStats(ByVal nDPRec As Integer, ByVal nSigRec As Integer, _
          ByVal bAllStrategies As Boolean, _
          ByVal bIgnoreExits As Boolean, ByVal oOrder As COrderStrategy, ByRef tStats As TSTATS)
      Dim nI As Integer
      Dim nExit As Integer
      Dim nRec As Integer
      ' nSigRec indexes the track arrays and nDPRec is a DP record. nRec is the DP record of the
      ' signal being reported.
      Dim nSig As Integer = anSig(nSigRec)
      nRec = anRec(nSigRec)

      ' Two passes fill the stats. The first fills sigOP from the signal value, and the second
      ' fills sig and SigType, skipping entries when the exits count.
      tStats.sig = 0
      tStats.sigOP = 0
      tStats.sigUnMasked = nSig

      'If the stats should reflect the order then let's preserve the stats exit
      If bIgnoreExits Then
        ' bIgnoreExits clears nExit, so the exit branches below are never taken.
        nExit = 0
      Else
        nExit = nSig And 496
      End If

      'If there is a current signal then continue star monitor
      If (nSig And 69633) <> 0 Then
        'The signal is buy or sell
        If (nSig And 196608) <> 0 AndAlso (nSig And 786432) = 0 AndAlso (nSig And 14336) = 0 Then
          'The buy order is implemented
          If nRec = nDPRec Then  'The buy is at the same place in the orders
            tStats.sigOP = 1
          ElseIf nRec < nDPRec Then
            'The Buy order has not been implemented yet the last signal is a buy or cover
            tStats.sigOP = SIG_TRADING_LONG
          End If
        ElseIf nRec = nDPRec Then
          If (nSig And 983040) = 50331648 Then
            tStats.sigOP = 1
          Else
            tStats.sigOP = 4096
          End If
        End If
      ElseIf (nSig And 139266) <> 0 Then
        'The signal is Short or Short Sell
        If (nSig And 196608) <> 0 AndAlso (nSig And 786432) = 0 AndAlso (nSig And 14336) = 0 Then
          If nRec = nDPRec Then
            tStats.sigOP = 2
          ElseIf nRec < nDPRec Then
            tStats.sigOP = SIG_TRADING_SHORT
          End If
        ElseIf nRec = nDPRec Then
          If (nSig And 983040) = 50331648 Then
            tStats.sigOP = 2
          Else
            tStats.sigOP = 8192
          End If
        End If
      End If

      ' When all 496 bits are set and no entry was reported, the older signals are walked back
      ' to the nearest long or short one. That gives the direction of the position being closed.
      Dim nNegSig As Integer
      If nExit = 496 Then
        If tStats.sigOP = 0 And (nSig And 14336) = 0 Then
          If (nSig And 512) <> 0 Then
            'Regular exit
            tStats.sigOP = tStats.sigOP Or 512
          ElseIf (nSig And 1024) <> 0 Then
            'Stop out
            tStats.sigOP = tStats.sigOP Or 1024
          ElseIf nSigRec > 0 Then
            'Locate when the last order is implimented
            For nI = nSigRec - 1 To 0 Step -1
              nNegSig = anSig(nI)
              If (nNegSig And 69633) <> 0 Then
                tStats.sigOP = tStats.sigOP Or SIG_TRADING_LONG
                Exit For
              ElseIf (nNegSig And 139266) <> 0 Then
                tStats.sigOP = tStats.sigOP Or SIG_TRADING_SHORT
                Exit For
              End If
            Next nI
          End If
        End If
      ElseIf (nSig And 786432) <> 0 AndAlso nRec = nDPRec AndAlso (oOrder.nExitExecution And 496) = 0 AndAlso (oOrder.nExitExecution And 251658240) = 0 Then
        'This is not something that follows the close at the end of the simulation. For now a signal 
        '   Needs to be produced and let the rest of the code do the pushing of the next bar open
        For nI = nSigRec To 0 Step -1
          ' When an order closes on this record, the nearest earlier signal with 496 bits
          ' supplies the exit bits. This only happens when the order's exit execution carries
          ' neither mask.
          If (anSig(nI) And 496) <> 0 Then
            tStats.sigOP = tStats.sigOP Or (anSig(nI) And 496)
            Exit For
          End If
        Next nI
      ElseIf nExit <> 0 AndAlso nRec = nDPRec Then
        tStats.sigOP = tStats.sigOP Or nExit
      ElseIf (nSig And 1536) <> 0 Then
        nSig = nSig And 1536
        If nRec = nDPRec Then
          tStats.sigOP = tStats.sigOP Or nSig
        ElseIf nRec < nDPRec Then
          tStats.sigOP = tStats.sigOP Or CInt(IIf(nSig = 512, SIG_TRADING_LONG, SIG_TRADING_SHORT))
        End If
      End If

      'Repeat the process, the first time for signals only
      If (nSig And 69633) <> 0 AndAlso nExit = 0 Then
        'The signal is buy or sell
        If (nSig And 196608) <> 0 AndAlso (nSig And 786432) = 0 AndAlso (nSig And 14336) = 0 Then
          'The buy order is implemented
          If nRec = nDPRec Then  'The buy is at the same place in the orders
            tStats.sig = 1
          ElseIf nRec < nDPRec Then
            'The Buy order has not been implemented yet the last signal is a buy or cover
            tStats.sig = SIG_TRADING_LONG
          End If
          tStats.SigType = 1
        ElseIf nRec = nDPRec Then
          If (nSig And 983040) = 50331648 Then
            tStats.sig = 1
          Else
            tStats.sig = 4096
          End If
          tStats.SigType = 1
        End If
      ElseIf (nSig And 139266) <> 0 AndAlso nExit = 0 Then
        'The signal is Short or Short Sell
        If (nSig And 196608) <> 0 AndAlso (nSig And 786432) = 0 AndAlso (nSig And 14336) = 0 Then
          If nRec = nDPRec Then
            tStats.sig = 2
          ElseIf nRec < nDPRec Then
            tStats.sig = SIG_TRADING_SHORT
          End If
          tStats.SigType = -1
        ElseIf nRec = nDPRec Then
          If (nSig And 983040) = 50331648 Then
            tStats.sig = 2
          Else
            tStats.sig = 8192
          End If
          tStats.SigType = -1
        End If
      ElseIf nExit = 496 Then
        If (nSig And 512) <> 0 Then
          'Regular exit
          tStats.sig = 512
          tStats.SigType = 1
        ElseIf (nSig And 1024) <> 0 Then
          'Stop out
          tStats.sig = 1024
          tStats.SigType = -1
        ElseIf (nSig And 65536) = 65536 Then
          tStats.sig = 1
          tStats.SigType = -1
        ElseIf (nSig And 131072) = 131072 Then
          tStats.sig = 2
          tStats.SigType = -1
        ElseIf nSigRec > 0 Then
          'Locate when the last order is implimented
          For nI = nSigRec - 1 To 0 Step -1
            nNegSig = anSig(nI)
            If (nNegSig And 69633) <> 0 Then
              tStats.sig = SIG_TRADING_LONG
              tStats.SigType = 1
              Exit For
            ElseIf (nNegSig And 139266) <> 0 Then
              tStats.sig = SIG_TRADING_SHORT
              tStats.SigType = -1
              Exit For
            End If
          Next nI
        End If
      ElseIf Not (nExit = 0) And nRec = nDPRec Then
        ' A reversal keeps its new entry beside the exit code, as sigOP has them.
        tStats.sig = IIf(nExit = StopSignal.ReversalStop, tStats.sigOP, nSig And 496)
      ElseIf Not ((nSig And 786432) = 0) And nRec = nDPRec Then
        'Sig sticks around for the length of the order when a position is closed
        For nI = nSigRec To 0 Step -1
          If (anSig(nI) And 496) <> 0 Then
            tStats.sig = anSig(nI) And 496
            Exit For
          End If
        Next nI
      ElseIf (nSig And 1536) <> 0 Then
        nSig = nSig And 1536
        If nRec = nDPRec Then
          tStats.sig = nSig
        ElseIf nRec < nDPRec Then
          tStats.sig = CInt(IIf(nSig = 512, SIG_TRADING_LONG, SIG_TRADING_SHORT))
        End If
        tStats.SigType = CShort(IIf(nSig = 512, 1, -1))
      End If

      ' DaysInSig is the DP record distance from the nearest signed signal at or before nSigRec.
      ' Example: that signal on record 40 and nDPRec 47 give 7.
      If tStats.SigType <> 0 Then
        For nI = nSigRec To 0 Step -1
          If PureSigSign(anSig(nI)) <> enuSigSign.enuNone Then
            tStats.DaysInSig = CShort(nDPRec - anRec(nI))
            Exit For
          End If
        Next nI

        ' On the bar of the signal itself, when the 1048576 bit is set, the 50331648 bits are
        ' clear and order stats are wanted, sig is reported as 4096 or 8192 by direction.
        If tStats.DaysInSig = 0 And Not ((nSig And 1048576) = 0) And (nSig And 50331648) = 0 And Not bAllStrategies Then
          Select Case tStats.SigType
            Case 1
              tStats.sig = 4096
            Case -1
              tStats.sig = 8192
          End Select
        End If
      End If
    End Sub

    '**********************************************************************************
    'Description : Calculate the profit stats for the track in the indicated range
    'Parameters  : oDP           (i) pointer to object of the base DP class
    '              oSymbol       (i) the symbol object
    '              oProfitData   (i) pointer to the profit object to use
    '              nStartRec     (i) the starting record
    '              nNumRec       (i) the number of records to process
    '              tProfitStats  (o) the resulting profit stats
    '**********************************************************************************
    Public Sub CalcProfitInRange(ByVal oDP As COTDPBase, ByVal oSymbol As INSSymbol, _
          ByVal oProfitData As IProfitData, ByVal nStartRec As Integer, _
          ByVal nNumRec As Integer, ByRef tProfitStats As TypeProfitStats)
      ' The range is passed through unchanged. The DP's close prices are used.
      tProfitStats.Calculate(anSig, anRec, nNumSignals, oDP.ArrClose(), oDP.ArrTBO, oDP.TradePeriodPC.NumBarsPerYear, _
                     oProfitData, nStartRec, nNumRec)
    End Sub
#End Region

    Default Public ReadOnly Property Signal(ByVal nRec As Integer) As enuSigSign
      Get
        ' The scan stops early, which needs anRec ascending. An absent record gives sign 0.
        For nI As Integer = 0 To nNumSignals - 1
          If anRec(nI) = nRec Then
            Return SigSign(anSig(nI))
          ElseIf anRec(nI) > nRec Then
            Return enuSigSign.enuNone
          End If
        Next nI
        Return enuSigSign.enuNone
      End Get
    End Property

    Public ReadOnly Property RawSignal(ByVal nRec As Integer) As Integer
      Get
        ' The same ordered scan. An absent record gives 0.
        For nI As Integer = 0 To nNumSignals - 1
          If anRec(nI) = nRec Then
            Return anSig(nI)
          ElseIf anRec(nI) > nRec Then
            Return 0
          End If
        Next nI
        Return 0
      End Get
    End Property

    Public ReadOnly Property Index(ByVal nRec As Integer) As Integer
      Get
        ' Returns 0 when nRec has no signal, the same value as for the first signal.
        For nI As Integer = 0 To nNumSignals - 1
          If anRec(nI) = nRec Then
            Return nI
          ElseIf anRec(nI) > nRec Then
            Return 0
          End If
        Next nI
        Return 0
      End Get
    End Property


    '**********************************************************************************
    'Description : Set signals for the selected track. This is used mostly in the
    '              case of loading orders where a specific record is used to add
    '              multiple signals. For this reason the number of entries can be
    '              incremented by values other than 1
    'Parameters  : anSig          the signals array
    '              anRec          the record to which the signal refers too
    '              nNumSig        the current number of signals in the array
    '              nIncrementBy   the number by which to increment the number of signals
    '**********************************************************************************
    Private Sub SetSignal(ByVal anSig() As Integer, ByVal anRec() As Integer, _
              ByVal nSig As Integer, ByVal nRec As Integer, ByRef nNumSig As Integer, _
              ByVal nIncrementBy As Integer, ByVal bReplace As Boolean)
      'First verify if we need to re-write or wipe the previous entry
      If nNumSig > 0 Then
        ' bReplace overwrites a signal already on nRec. Without it, only an exact duplicate of
        ' the last signal is skipped.
        If bReplace Then
          If anRec(nNumSig - 1) = nRec Then
            anSig(nNumSig - 1) = nSig
            Return
          End If
        ElseIf anSig(nNumSig - 1) = nSig And anRec(nNumSig - 1) = nRec Then
          Return
        End If
      End If

      'Both parameters are in the same place. 
      anSig(nNumSig) = nSig
      ' The arrays are passed ByVal but are references, so these writes reach the caller's
      ' arrays.
      anRec(nNumSig) = nRec
      ' nIncrementBy can be above 1 to step over slots the caller has already filled.
      nNumSig = nNumSig + nIncrementBy
    End Sub

#Region " CTypeTrack IComparable Implementation "

    '**********************************************************************************
    'Description : Compare the track with another TypeTrack object
    'Returns     : 0    if both objects are equal,
    '               -1  if source is less than destination
    '               1   if source is larger than destination
    '**********************************************************************************
    Public Function CompareTo(ByVal oObj As Object) As Integer Implements System.IComparable.CompareTo
      Dim retVal As Integer
      If oObj Is Nothing Then Return 1
      If Not TypeOf oObj Is TypeTrack Then
        Throw New ArgumentException("Invalid object type (!=TypeTrack).", oObj.ToString())
      End If
      Dim tTrack As TypeTrack
      If oObj Is Nothing Then
        tTrack = Nothing
      Else
        tTrack = CType(oObj, TypeTrack)
      End If

      'All fields are important manipulate that
      retVal = String.Compare(sSystem, tTrack.sSystem)
      If retVal <> 0 Then Return retVal

      'All fields are important manipulate that
      retVal = bPassed.CompareTo(tTrack.bPassed)
      If retVal <> 0 Then Return retVal

      'All fields are important manipulate that
      retVal = nPeriodicity.CompareTo(tTrack.nPeriodicity)
      If retVal <> 0 Then Return retVal

      'All fields are important manipulate that
      retVal = nCompression.CompareTo(tTrack.nCompression)
      If retVal <> 0 Then Return retVal

      'All fields are important manipulate that
      retVal = nColor.CompareTo(tTrack.nColor)
      If retVal <> 0 Then Return retVal

      ' bForced, the data timeframe and the stats are not compared.
      retVal = nNumSignals.CompareTo(tTrack.nNumSignals)
      If retVal <> 0 Then Return retVal

      'Signals and Records
      For i As Integer = 0 To nNumSignals - 1
        retVal = anSig(i).CompareTo(tTrack.anSig(i))
        If retVal <> 0 Then Return retVal

        retVal = anRec(i).CompareTo(tTrack.anRec(i))
        If retVal <> 0 Then Return retVal
      Next i

      Return 0
    End Function
#End Region


    '**********************************************************************************
    'Description : Store the class data to disk
    'Parameters  : oBin           (i) the binary writer where the data will be stored
    'Returns     : nothing
    '**********************************************************************************
    Public Sub ToBinary(ByVal oBin As BinaryWriter)
      ' bForced is written before bPassed, and FromBinary reads them in the same order.
      StringToBinary(sSystem, oBin)

      ' Signals and records are written interleaved in pairs.
      oBin.Write(bForced)
      oBin.Write(bPassed)

      'The periodicity
      oBin.Write(CShort(nPeriodicity))
      oBin.Write(nCompression)
      oBin.Write(nColor)
      oBin.Write(nNumSignals)
      For nI As Integer = 0 To nNumSignals - 1
        oBin.Write(anSig(nI))
        oBin.Write(anRec(nI))
      Next nI
    End Sub

    '**********************************************************************************
    'Description : Reads an instance from binary file.
    'Parameters  : oBin           (i) the binary reader to read from
    '**********************************************************************************
    Public Sub FromBinary(ByVal oBin As BinaryReader)

      sSystem = StringFromBinary(oBin)
      bForced = oBin.ReadBoolean
      bPassed = oBin.ReadBoolean

      nPeriodicity = CType(oBin.ReadInt16, enuPeriodicity)
      ' The data timeframe and stats are not stored, so reading resets them.
      nDataPeriodicity = nPeriodicity
      nCompression = oBin.ReadInt16
      nDataCompression = nCompression

      nColor = oBin.ReadInt32
      nNumSignals = oBin.ReadInt32

      ReDim anSig(nNumSignals - 1)
      ReDim anRec(nNumSignals - 1)

      For nI As Integer = 0 To nNumSignals - 1
        anSig(nI) = oBin.ReadInt32
        anRec(nI) = oBin.ReadInt32
      Next nI

      'Initialize the dynamic stats
      colDynamicStats = New Dictionary(Of Date, TypeSysStats)
    End Sub

  End Structure

  '**********************************************************************************
  'Description : Filter structure
  'Members     : sName         the name of the indicated filter
  '              sShortName    the short name of the indicated filter (for 80 columns)
  '              nNumRec      number of DP records to which it applies
  '              abLongs       array of longs
  '              abShorts      array of shorts
  '**********************************************************************************
  Friend Structure TypeFilter
    Implements IComparable

    ''' <summary>
    ''' A filter holds one long and one short flag per DP record.
    ''' </summary>
    Public sName As String
    Public sShortName As String
    Public abLongs() As Boolean
    Public abShorts() As Boolean
    Public nNumRec As Integer

    '**********************************************************************************
    'Description : The constructor saves the interim filter data
    'Parameters  : sName          (i) the filter name
    'Returns     : nothing
    '**********************************************************************************
    Public Sub New(ByVal sName As String, ByVal sShortName As String, _
           ByVal nNumRec As Integer, ByVal abLongs As Array, ByVal abShorts As Array)
      Me.sName = sName
      Me.sShortName = sShortName
      Me.nNumRec = nNumRec
      ' CopyTo throws if the source is longer than nNumRec.
      ReDim Me.abLongs(nNumRec - 1)
      ReDim Me.abShorts(nNumRec - 1)
      abLongs.CopyTo(Me.abLongs, 0)
      abShorts.CopyTo(Me.abShorts, 0)
    End Sub

    '**********************************************************************************
    'Description : The constructor saves the interim filter data
    'Parameters  : sName          (i) the filter name
    'Returns     : nothing
    '**********************************************************************************
    Public Sub New(ByVal sName As String, ByVal sShortName As String, _
           ByVal nNumRec As Integer, ByVal abLongs() As Boolean, ByVal abShorts() As Boolean)
      Me.sName = sName
      Me.sShortName = sShortName
      Me.nNumRec = nNumRec
      ' Same rule: the source arrays must not be longer than nNumRec.
      ReDim Me.abLongs(nNumRec - 1)
      ReDim Me.abShorts(nNumRec - 1)
      abLongs.CopyTo(Me.abLongs, 0)
      abShorts.CopyTo(Me.abShorts, 0)
    End Sub

    '**********************************************************************************
    'Description : The constructor that reads the class from the disk
    'Parameters  : oBinReader     (i) the binary reader from where to retreieve the data
    'Returns     : nothing
    '**********************************************************************************
    Public Sub New(ByVal oBinReader As BinaryReader)
      FromBinary(oBinReader)
    End Sub

    '**********************************************************************************
    'Description : Convert origin filter to destination
    'Parameters  : oDPFrom         (i) converting from DP
    '              oDPTo           (i) converting to DP
    '              bPreventCheating (i) if true is setting prevent cheating
    '              bNextBar        (i) true if the filter is moved to the next bar
    'Returns     : nothing
    '**********************************************************************************
    Public Sub Convert(ByVal oDPFrom As COTDPBase, ByVal oDPTo As COTDPBase, ByVal bPreventCheating As Boolean, ByVal bNextBar As Boolean)
      ' An empty filter is left as is.
      If nNumRec = 0 Then Return

      Dim abLongsDst() As Boolean
      Dim abShortsDst() As Boolean

      Convert(oDPFrom, oDPTo, nNumRec, abLongs, abShorts, abLongsDst, abShortsDst, bPreventCheating, bNextBar)
      abShorts = abShortsDst
      abLongs = abLongsDst
      ' After conversion the filter covers every destination record.
      nNumRec = oDPTo.NumRec
    End Sub

    '**********************************************************************************
    'Description : Convert origin filter to destination
    'Parameters  : oDPFrom         (i) converting from DP
    '              oDPTo           (i) converting to DP
    '              nNumRec        (i) number of DP records for the from DP
    '              abLongs        (i) the array of longs
    '              abShorts       (i) the array of shorts
    '              abLongDst      (o) the array of longs
    '              abShortDst     (o) the array of shorts
    '              bPreventCheating (i) if true is setting prevent cheating
    '              bNextBar        (i) true if the filter is moved to the next bar
    'Returns     : nothing
    '**********************************************************************************
    Friend Shared Sub Convert(ByVal oDPFrom As COTDPBase, ByVal oDPTo As COTDPBase, _
       ByVal nNumRec As Integer, ByVal abLongs() As Boolean, ByVal abShorts() As Boolean, _
       ByRef abLongDst() As Boolean, ByRef abShortDst() As Boolean, _
       ByVal bPreventCheating As Boolean, ByVal bNextBar As Boolean)
      Dim bExactMatch As Boolean
      Dim bNextBarAdj As Boolean
      Dim dCapDate As Date
      Dim dProxDate As Date
      Dim nI As Integer
      Dim nNextRecDest As Integer
      Dim nPrevRecDest As Integer
      Dim nThisRecDest As Integer
      Dim nRecTrans As Integer

      ' The outputs always cover every destination record. They stay all False when nNumRec is
      ' 0.
      ReDim abLongDst(oDPTo.NumRec - 1)
      ReDim abShortDst(oDPTo.NumRec - 1)
      If nNumRec = 0 Then Exit Sub

      bExactMatch = (oDPFrom.Periodicity = oDPTo.Periodicity AndAlso oDPFrom.Compression = oDPTo.Compression AndAlso _
                     String.Compare(oDPFrom.Symbol, oDPTo.Symbol, True) = 0)
      ' bNextBarAdj is True when the destination is coarser than the source, using the same test
      ' as the track conversion.
      bNextBarAdj = (CInt(oDPTo.Periodicity) > CInt(oDPFrom.Periodicity) OrElse (oDPTo.Periodicity = oDPFrom.Periodicity AndAlso oDPTo.Compression > oDPFrom.Compression))

      'Here the variable bNextBar is used because it does indeed
      '  mimic the same behavior
      '  So here the bNextBar becomes in fact bPreventCheating
      'This leaves the interim filters untouched as is the case in
      '  other interim areas of signals
      nPrevRecDest = -1
      ' In prevent-cheating mode, each source record i fills destination records from its own
      ' mapping to the mapping of i+1, both inclusive. The next record overwrites the shared
      ' endpoint. Example: mappings 0, 2, 5 give v0, v0, v1, v1, v1, v1.
      If bPreventCheating Then
        For nI = 0 To nNumRec - 2
          nThisRecDest = CStrategyBlockUtils.ConvertRecord(oDPFrom, oDPTo, nI, bExactMatch, True)
          ' bNextBar shifts the start one bar later, except on destination record 0.
          If bNextBar AndAlso nThisRecDest > 0 Then
            nThisRecDest = nThisRecDest + 1
          End If
          nNextRecDest = CStrategyBlockUtils.ConvertRecord(oDPFrom, oDPTo, nI + 1, bExactMatch, True)
          ' The last source record is only used as an end bound. If it does not map, the last
          ' destination record is used instead.
          If nNextRecDest < 0 AndAlso nI = nNumRec - 2 Then
            nNextRecDest = oDPTo.NumRec - 1
          End If
          ' A source record is skipped when either end fails to map.
          If nThisRecDest >= 0 AndAlso nNextRecDest >= 0 Then
            For nRecTrans = nThisRecDest To nNextRecDest
              abLongDst(nRecTrans) = abLongs(nI)
              abShortDst(nRecTrans) = abShorts(nI)
            Next nRecTrans
          End If
        Next nI
      Else

        ' Without prevent cheating, each source record fills the records after the previous
        ' mapped one, up to and including its own mapping. Records up to the first mapped one
        ' stay False, because that mapping only sets nPrevRecDest.
        For nI = 0 To nNumRec - 1
          nThisRecDest = CStrategyBlockUtils.ConvertRecord(oDPFrom, oDPTo, nI, bExactMatch, True)
          If nThisRecDest >= 0 Then
            ' The first mapped source record only sets the start, so nothing is written for it.
            If nPrevRecDest >= 0 Then
              If bNextBar Then
                nThisRecDest = nThisRecDest + 1
              End If
              ' For a coarser destination, only the source bar that is the last one inside its
              ' destination bar is used. Other bars are skipped before nPrevRecDest moves.
              If bNextBarAdj AndAlso nThisRecDest < oDPTo.NumRec Then
                dProxDate = oDPTo.TradePeriodPC.NextTradeDate(oDPTo.Date(nThisRecDest))
                dCapDate = oDPFrom.TradePeriodPC.PrevTradeDate(dProxDate)
                If CompareDates(dCapDate, oDPFrom.Date(nI)) <> 0 Then
                  Continue For
                End If
              End If

              For nRecTrans = nPrevRecDest + 1 To Math.Min(nThisRecDest, oDPTo.NumRec - 1)
                abLongDst(nRecTrans) = abLongs(nI)
                abShortDst(nRecTrans) = abShorts(nI)
              Next nRecTrans
            End If
            nPrevRecDest = nThisRecDest
          End If
        Next nI
        ' On an exact match, every source record maps one to one, so there is no tail to fill.
        If Not bExactMatch Then
          'If the last bar is not successfully synced then continueth the signals
          '  to the end of the line. Because the expanded dp might not have the
          '  same ending day as the condensed without this code we would lose
          '  one day of filtering data.

          For nRecTrans = nPrevRecDest + 1 To oDPTo.NumRec - 1
            abLongDst(nRecTrans) = abLongs(nNumRec - 1)
            abShortDst(nRecTrans) = abShorts(nNumRec - 1)
          Next nRecTrans
        End If
      End If
    End Sub

    '**********************************************************************************
    'Description : Merge two TypeFilter structures
    'Parameters  : tSourceFilter    (i) the interm source filter
    '              nStartRec        (i) the index of the start record
    '              nEndRec          (i) the index of the end record
    '              bOverwriteEntire If TRUE then the signals in the section will be
    '                               absolutely overwritten, else accoring with the
    '                               algorithmic rules
    '**********************************************************************************
    Public Sub Merge(ByVal tSourceFilter As TypeFilter, _
          ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
          ByVal bOverwriteEntireSection As Boolean)
      Dim nLenCopy As Integer

      ' Inclusive range, copied at the same indexes.
      nLenCopy = nEndRec - nStartRec + 1
      If nLenCopy <= 0 Then Exit Sub

      ' An empty source empties this filter.
      If tSourceFilter.nNumRec = 0 Then
        ReDim Preserve abLongs(-1)
        ReDim Preserve abShorts(-1)
        nNumRec = 0
        Exit Sub
      End If

      ' ReDim Preserve keeps existing values when the lengths differ.
      If tSourceFilter.nNumRec <> nNumRec Then
        ReDim Preserve abLongs(tSourceFilter.nNumRec - 1)
        ReDim Preserve abShorts(tSourceFilter.nNumRec - 1)
      End If
      System.Array.Copy(tSourceFilter.abLongs, nStartRec, abLongs, nStartRec, nLenCopy)
      System.Array.Copy(tSourceFilter.abShorts, nStartRec, abShorts, nStartRec, nLenCopy)
      ' nNumRec follows the source, matching the resized arrays.
      nNumRec = tSourceFilter.nNumRec
    End Sub

    '**********************************************************************************
    'Description : Compare the filter with another TypeFilter object
    'Returns     : 0    if both objects are equal,
    '               -1  if source is less than destination
    '               1   if source is larger than destination
    '**********************************************************************************
    Public Function CompareTo(ByVal oObj As Object) As Integer Implements System.IComparable.CompareTo
      If oObj Is Nothing Then Return 1
      If Not TypeOf oObj Is TypeFilter Then
        Throw New ArgumentException("Invalid object type (!=TypeFilter).", oObj.ToString())
      End If
      Dim retVal As Integer
      Dim tFilter As TypeFilter
      If oObj Is Nothing Then
        tFilter = Nothing
      Else
        tFilter = CType(oObj, TypeFilter)
      End If

      'All fields are important manipulate that
      retVal = String.Compare(sName, tFilter.sName)
      If retVal <> 0 Then Return retVal

      'All fields are important manipulate that
      retVal = String.Compare(sShortName, tFilter.sShortName)
      If retVal <> 0 Then Return retVal

      'All fields are important manipulate that
      retVal = nNumRec.CompareTo(tFilter.nNumRec)
      If retVal <> 0 Then Return retVal
      ' Values are compared record by record, longs first.
      For i As Integer = 0 To nNumRec - 1
        retVal = abLongs(i).CompareTo(tFilter.abLongs(i))
        If retVal <> 0 Then Return retVal

        retVal = abShorts(i).CompareTo(tFilter.abShorts(i))
        If retVal <> 0 Then Return retVal
      Next i

      Return 0
    End Function

    '**********************************************************************************
    'Description : Store the class data to disk
    'Parameters  : oBin           (i) the binary writer on which the data will be stored
    'Returns     : nothing
    '**********************************************************************************
    Public Sub ToBinary(ByVal oBin As BinaryWriter)
      ' Layout: two strings, an Int32 count, then the long and short flags interleaved per
      ' record.
      StringToBinary(sName, oBin)
      StringToBinary(sShortName, oBin)
      oBin.Write(nNumRec)
      For nI As Integer = 0 To nNumRec - 1
        oBin.Write(abLongs(nI))
        oBin.Write(abShorts(nI))
      Next nI
    End Sub

    '**********************************************************************************
    'Description : Reads an instance from binary file.
    'Parameters  : oBin           (i) the binary reader to read from
    '**********************************************************************************
    Public Sub FromBinary(ByVal oBin As BinaryReader)

      sName = StringFromBinary(oBin)
      sShortName = StringFromBinary(oBin)
      nNumRec = oBin.ReadInt32
      ' A count of 0 gives empty arrays.
      ReDim abLongs(nNumRec - 1)
      ReDim abShorts(nNumRec - 1)

      For nI As Integer = 0 To nNumRec - 1
        abLongs(nI) = oBin.ReadBoolean
        abShorts(nI) = oBin.ReadBoolean
      Next nI
    End Sub
  End Structure

#End Region

End Class

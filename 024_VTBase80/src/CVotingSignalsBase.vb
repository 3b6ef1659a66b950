''' <summary>
''' The signals a strategy block produced for one symbol, kept per time frame: the voted line with
''' its long and short scores, the tracks of the systems that voted, the filters, the orders and
''' their statistics, and the child signals of the blocks connected to it. CVotingSignals in
''' VTVotingEngine80 keeps them and supplies every member.
''' </summary>
Public MustInherit Class CVotingSignalsBase

#Region "General"

    ''' <summary>
    ''' Compare it with the sUniqueId that GetSignals and GetSignalsEx search by.
    ''' </summary>
    Public MustOverride ReadOnly Property UniqueID() As String
    ''' <summary>
    ''' On this base the four symbol keys are read-only and change only through the four Set methods
    ''' below, one for each key.
    ''' </summary>
    Public MustOverride ReadOnly Property Symbol() As String
    Public MustOverride ReadOnly Property Country() As String
    Public MustOverride ReadOnly Property Exchange() As String
    Public MustOverride ReadOnly Property SymbolType() As enuSymbolType
    Public MustOverride Sub SetSymbol(ByVal sSymbol As String)
    Public MustOverride Sub SetCountry(ByVal sCountry As String)
    Public MustOverride Sub SetExchange(ByVal sExchange As String)
    Public MustOverride Sub SetSymbolType(ByVal nSymbolType As enuSymbolType)

    ''' <summary>
    ''' HasVote, HasTracks and HasFilters take no time frame, so they cannot say which periodicity
    ''' and compression holds the data.
    ''' </summary>
    Public MustOverride ReadOnly Property HasVote() As Boolean
    Public MustOverride ReadOnly Property HasTracks() As Boolean
    Public MustOverride ReadOnly Property HasFilters() As Boolean
    Public MustOverride Property VotedPassed() As Boolean
    ''' <summary>
    ''' Default property: oSignals(nPeriodicity, nCompression) reads or writes this count for that
    ''' time frame without naming TickCount.
    ''' </summary>
    Default Public MustOverride Property TickCount(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

    ''' <summary>
    ''' It gets none of ToBinary's flags or its level count, so what ToBinary writes must be
    ''' readable without them; change the two together.
    ''' </summary>
    Public MustOverride Sub FromBinary(ByVal oBin As System.IO.BinaryReader)
    ' Writes what FromBinary reads: the parts the flags ask for, and nLevels levels of child signals.
    Public MustOverride Sub ToBinary(ByVal oBin As System.IO.BinaryWriter, ByVal bVoteLine As Boolean, ByVal bSystemTracks As Boolean, ByVal bVotedFilter As Boolean, ByVal bFilterTracks As Boolean, ByVal bScores As Boolean, ByVal nLevels As Integer)

#End Region

#Region "Voting"

    ''' <summary>
    ''' Gives the count for one time frame without handing back the arrays that VotedSignals fills.
    ''' </summary>
    Public MustOverride Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' Sparse form: anSig and anRec run in parallel, one entry per signal with its record, and the
    ''' long and short scores sit alongside. Because the arrays are ByRef, the implementation may
    ''' replace the caller's arrays.
    ''' </summary>
    Public MustOverride Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    ''' <summary>
    ''' Dense form over nNumRec records from nStartRec: there is no record array, so positions in
    ''' anSig and the score arrays stand for records counted from nStartRec.
    ''' </summary>
    Public MustOverride Function VotedSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef anSig() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    ''' <summary>
    ''' Returns the source names as strings through asSource; SetVoteLineSource writes such a list
    ''' together with its count.
    ''' </summary>
    Public MustOverride Function VotedSignalsSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSource() As String) As Integer
    ' nNumRec records of the data pack, lNumSignals of them carrying a signal.
    Public MustOverride Sub SetVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRec As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    ''' <summary>
    ''' The writer that matches VotedSignalsRange, taking the same dense arrays for lNumRec records
    ''' from lStartRec.
    ''' </summary>
    Public MustOverride Sub SetVoteLineRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    ''' <summary>
    ''' nNumSignalsSource gives how many entries of asSource are meant.
    ''' </summary>
    Public MustOverride Sub SetVoteLineSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumSignalsSource As Integer, ByRef asSource() As String)
    ''' <summary>
    ''' A Sub, unlike VotedSignalsSource: asSources, passed ByRef, is its only result.
    ''' </summary>
    Public MustOverride Sub GetSignalSources(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSources() As String)

#End Region

#Region "Tracks and Filters"

    ''' <summary>
    ''' Adds one system's track in sparse form (nNumSignals signals with their records), with its
    ''' passed and forced flags and the colour it is drawn in.
    ''' </summary>
    Public MustOverride Sub AddSystem(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal nColor As Integer, ByVal nNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer)
    ''' <summary>
    ''' The dense form of AddSystem: nNumRec records from nStartRec, so it takes no record array.
    ''' </summary>
    Public MustOverride Sub AddSystemRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal nColor As Integer, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef anSig() As Integer)
    Public MustOverride Function NumTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' nIndex picks a track among those NumTracks counts. Besides the signals, it hands back the
    ''' track's own periodicity and compression, apart from the time frame passed in.
    ''' </summary>
    Public MustOverride Function TrackSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef lColor As Integer) As Integer
    Public MustOverride Function TrackSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef lColor As Integer) As Integer
    ''' <summary>
    ''' Takes the system name and an index with new passed and forced flags; no signals are passed.
    ''' </summary>
    Public MustOverride Sub UpdateTrackIndex(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal nIndex As Integer, ByVal bPassed As Boolean, ByVal bForced As Boolean)
    ''' <summary>
    ''' Works on one time frame only; filters have their own ClearFilters.
    ''' </summary>
    Public MustOverride Sub ClearTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ''' <summary>
    ''' The filter is kept as Boolean arrays, one for long and one for short, not as signal codes
    ''' like the vote line.
    ''' </summary>
    Public MustOverride Function VotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer
    Public MustOverride Function NumFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' For one filter, picked by nIndex among those NumFilters counts: its full and short names and
    ''' its long and short Boolean arrays.
    ''' </summary>
    Public MustOverride Function TrackFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sFilterName As String, ByRef sShortFilterName As String, ByRef abLongs() As Boolean, ByRef abShorts() As Boolean) As Integer
    Public MustOverride Sub ClearFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

#End Region

#Region "Orders and Statistics"

    ''' <summary>
    ''' GetOrders and SetOrders move the COrderStrategy array as a whole; SetOrders is also given
    ''' the count as nNumOrders.
    ''' </summary>
    Public MustOverride Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Public MustOverride Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef aoOrders() As COrderStrategy) As Integer
    Public MustOverride Sub SetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumOrders As Integer, ByRef aoOrders() As COrderStrategy)
    ''' <summary>
    ''' Unlike SetOrders, it needs the data pack, a profile name and the analysis settings.
    ''' </summary>
    Public MustOverride Sub SaveOrders(ByVal oDP As CNSDPBase, ByVal sProfileName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tAnalyzeSettings As TypeAnalyzeSettings)

    ''' <summary>
    ''' The back-test window (nBegBT, nLenBT) and the forward-test window (nBegFT, nLenFT) match the
    ''' bt and ft figures of TSTATS. VotedStatistics reads a TSTATS back through ByRef, and
    ''' SetVotedStatistics takes one in.
    ''' </summary>
    Public MustOverride Sub CalcVotedStatistics(ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nRec As Integer, ByVal nBegBT As Integer, ByVal nLenBT As Integer, ByVal nBegFT As Integer, ByVal nLenFT As Integer, ByVal bAllStrategies As Boolean, ByRef tAnalyzeSettings As TypeAnalyzeSettings)
    Public MustOverride Sub SetVotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)
    Public MustOverride Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef t_Stats As TSTATS)
    ''' <summary>
    ''' Picks its bar by dDate rather than by record number, and fills a TSTATS as VotedStatistics
    ''' does.
    ''' </summary>
    Public MustOverride Sub SignalStatistics(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal bAllStrategies As Boolean, ByRef tStats As TSTATS)
    ''' <summary>
    ''' Statistics for one track (nIndex) as a TypeSysStats. SetTrackStatistics and TrackStatistics
    ''' key them by dBTEndDate as well as by the index.
    ''' </summary>
    Public MustOverride Sub CalcTrackStatistics(ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByVal nRec As Integer, ByVal nBegBT As Integer, ByVal nLenBT As Integer, ByVal nBegFT As Integer, ByVal nLenFT As Integer)
    Public MustOverride Sub SetTrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tSysStats As TypeSysStats)
    Public MustOverride Sub TrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef t_Stats As TypeSysStats)

#End Region

#Region "Conversion"

    ''' <summary>
    ''' Maps the vote line from oDPFrom's records to oDPTo's. Only this conversion gets the target
    ''' symbol and commissions; ConvertTracks and ConvertFilters take neither.
    ''' </summary>
    Public MustOverride Sub ConvertVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As CNSDPBase, ByVal oDPTo As CNSDPBase, ByVal oSymbolTo As INSSymbol, ByRef tCommissions As TypeTradeCommissions, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)
    Public MustOverride Sub ConvertTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As CNSDPBase, ByVal oDPTo As CNSDPBase, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)
    ''' <summary>
    ''' Takes bPreviousBar instead of the signals-only flag and the two tolerances that the other
    ''' conversions take.
    ''' </summary>
    Public MustOverride Sub ConvertFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As CNSDPBase, ByVal oDPTo As CNSDPBase, ByVal bPreventCheating As Boolean, ByVal bPreviousBar As Boolean)
    ''' <summary>
    ''' Here this object is the source and oDestSignals the target, with one flag per part. Merge
    ''' runs the other way, taking oSourceSignals into this object for nStartRec to nEndRec.
    ''' </summary>
    Public MustOverride Sub CopyTo(ByVal oDestSignals As CVotingSignalsBase, ByVal bTracks As Boolean, ByVal bVote As Boolean, ByVal bFilter As Boolean)
    Public MustOverride Sub Merge(ByVal oSourceSignals As CVotingSignalsBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean)

#End Region

#Region "Child Signals"

    ''' <summary>
    ''' Both the count and each indexed child are writable from outside.
    ''' </summary>
    Public MustOverride Property NumChildSignals() As Integer
    Public MustOverride Property ChildSignals(ByVal nIndex As Integer) As CVotingSignalsBase
    ''' <summary>
    ''' Returns an Integer and fills aoAlignSignals through ByRef, so the implementation may replace
    ''' that array.
    ''' </summary>
    Public MustOverride Function GetAlignedSignals(ByRef aoAlignSignals() As CVotingSignalsBase) As Integer
    ''' <summary>
    ''' Searches by unique id; GetSignalsEx adds nMaxLevelDeep to bound how many child levels it
    ''' goes down, and GetStrategySignals looks up by strategy name instead.
    ''' </summary>
    Public MustOverride Function GetSignals(ByVal sUniqueId As String) As CVotingSignalsBase
    Public MustOverride Function GetStrategySignals(ByVal sStrategy As String) As CVotingSignalsBase
    Public MustOverride Function GetSignalsEx(ByVal sUniqueId As String, ByVal nMaxLevelDeep As Integer) As CVotingSignalsBase

#End Region

End Class

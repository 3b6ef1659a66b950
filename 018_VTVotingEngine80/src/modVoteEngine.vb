Option Strict Off
Option Explicit On

Imports VTBase80

''' <summary>
''' The layout of a signal value as the voting engine passes it between its blocks, and the names
''' its blocks give the parts of it.
''' A system or vote gives its signal in the low bits: 1 long, 2 short, 4 a long exit (stop),
''' 8 a short exit, the stop code (enuStops) in &amp;H1F0, and 512 / 1024 for a reinforcing long /
''' short signal. The stops block turns executed entries and exits into the order bits:
''' &amp;H10000 long entry, &amp;H20000 short entry, &amp;H40000 / &amp;H80000 long / short exit,
''' &amp;H100000 an entry that expired, &amp;H200000 a re-entry, &amp;H400000 a reversal and &amp;H800000 an
''' entry that was never filled; the execution of the order is in &amp;HF000000 (TradeExecution).
''' </summary>
Public Module modVoteEngine

    Public Enum enuSignal
        sigNoSignal = 0
        None = 0
        BuySignal = 1
        [Long] = 1
        EnterLong = &H10000
        sigBuy = 1
        SellSignal = 2
        [Short] = 2
        EnterShort = &H20000
        sigShort = 2
        ' A position closed by a stop: a long one, a short one.
        StopSignal = 4
        StopSignalShort = 8
        ' The stop code (enuStops) of the exit.
        PLSig = &H1F0
        BuyRepeat = &H200
        SellRepeat = &H400
        sigLongRe = &H200
        sigShortRe = &H400
        ExitLong = &H40000
        ExitShort = &H80000
        sigReversal = &H400000
        ' An entry whose order was never filled.
        P4Error = &H800000
    End Enum

    Public Enum enumSignalMasks
        enuSigLMask = &H10000
        enuSigSMask = &H20000
        enuSigActive = &H30000
        enuExitMask = &H40000
        enuExitSMask = &H80000
        enuReEntryMask = &H200000
        enuReverseMask = &H400000
    End Enum

    ''' <summary>
    ''' The exit a stop search gives: a pure stop of a long or a short position, the strategy's
    ''' reversing signal, a new signal in the same direction (all trades) or a generated stop.
    ''' </summary>
    Public Enum StopSignal
        BuyStop = enuSignal.StopSignal
        SellStop = enuSignal.StopSignalShort
        ReversalStop = enuStops.enuStopReversing
        GeneratedStop = enuStops.enuStopGENERATED
        AllTradesStop = enuStops.enuStopEndOfData
    End Enum

    ''' <summary>
    ''' The flags of a voted signal a plot reads (they fit in a Short): the exits of a long and a
    ''' short position, the entries that expired, and the entries never filled, which add nothing.
    ''' </summary>
    Public Enum enuVoteSignals
        enuBuyExit = enuSignal.StopSignal
        enuSellExit = enuSignal.StopSignalShort
        enuMaxBuy = enuSignals.enuSignalsPendingLong
        enuMaxSell = enuSignals.enuSignalsPendingShort
        enuIgnore = enuSignal.P4Error
    End Enum

    ''' <summary>
    ''' How an order was executed, in the &amp;HF000000 bits of its signal: traded (&amp;H1000000) plus
    ''' at the close, the open, a stop market or stop limit level, or at the end of the data.
    ''' </summary>
    Public Enum TradeExecution
        enuTrade = &H1000000
        enuClose = &H2000000
        enuOpen = &H3000000
        enuStopMarket = &H4000000
        enuStopLimit = &H5000000
        enuEndOfData = &HE000000
    End Enum

    ''' <summary>The direction and exit bits, the part of a signal a wave of signals compares.</summary>
    Public Const WaveSig As Integer = enuSignal.BuySignal Or enuSignal.SellSignal Or enuSignal.StopSignal Or enuSignal.StopSignalShort

    ''' <summary>
    ''' The name of the stop a signal (or a stop code) exits on; empty when it carries none.
    ''' </summary>
    Public Function SigExitName(ByVal nSignal As Integer) As String
        Select Case nSignal And enuSignal.PLSig
            Case enuStops.enuStopReversing : Return "Reversing Signals"
            Case enuStops.enuStopSystemDefined : Return "System Defined"
            Case enuStops.enuStopFixedLoss : Return "Fixed Loss"
            Case enuStops.enuStopLossPivot : Return "Loss Pivot"
            Case enuStops.enuStopInactivity : Return "Inactivity"
            Case enuStops.enuStopFixedProfit : Return "Fixed Profit"
            Case enuStops.enuStopProfitPivot : Return "Profit Pivot"
            Case enuStops.enuStopProfitTrail : Return "Profit Trailing"
            Case enuStops.enuStopBreakEven : Return "Break Even"
            Case enuStops.enuStopTrailPivot : Return "Trailing Pivot"
            Case enuStops.enuStopNextPivot : Return "Next Pivot"
            Case enuStops.enuStopMovAvgXOver : Return "Moving Average Crossover"
            Case enuStops.enuStop2MovAvgXOver : Return "Two Moving Averages Crossover"
            Case enuStops.enuStopEights : Return "Eights"
            Case enuStops.enuStopUserDefined : Return "User Defined"
            Case enuStops.enuStopNBar : Return "N-Bar"
            Case enuStops.enuStopTimeBoundary : Return "Time Boundary"
            Case enuStops.enuStopOptionExpiration : Return "Option Expiration"
            Case enuStops.enuStopPositionFixedLoss : Return "Position Fixed Loss"
            Case enuStops.enuStopPositionFixedProfit : Return "Position Fixed Profit"
            Case enuStops.enuStopPositionTrailing : Return "Position Trailing"
            Case enuStops.enuStopTRADEPLAN : Return "Trade Plan"
            Case enuStops.enuStopGENERATED : Return "Generated"
            Case enuStops.enuStopEndOfData : Return "All Trades"
        End Select
        If (nSignal And (enuSignal.StopSignal Or enuSignal.StopSignalShort)) <> 0 Then Return "Stop"
        Return ""
    End Function

    ''' <summary>
    ''' The name of the execution of an order (the TradeExecution bits of its signal).
    ''' </summary>
    Public Function SigOrderTypeName(ByVal nExecution As Integer) As String
        Select Case nExecution And &HF000000
            Case TradeExecution.enuTrade Or TradeExecution.enuClose : Return "Market on Close"
            Case TradeExecution.enuTrade Or TradeExecution.enuOpen : Return "Market on Open"
            Case TradeExecution.enuTrade Or TradeExecution.enuStopMarket : Return "Stop Market"
            Case TradeExecution.enuTrade Or TradeExecution.enuStopLimit : Return "Stop Limit"
            Case TradeExecution.enuTrade Or TradeExecution.enuEndOfData : Return "End of Data"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' True for a voted entry that is not yet marked as on all lines (&amp;H3000000).
    ''' </summary>
    Public Function MakeFullSignal(ByVal nSignal As Integer) As Boolean
        Return (nSignal And enumSignalMasks.enuSigActive) <> 0 AndAlso (nSignal And &H3000000) = 0
    End Function

    ''' <summary>The arrays of the zig-zag calculation: its peaks and its valleys.</summary>
    Public Enum enuZigZagArrays
        ZIGZAG_TOPS = 0
        ZIGZAG_BOTTOMS = 1
    End Enum

    ''' <summary>An order's execution (TradeExecution bits); NONE for one never executed.</summary>
    Public Enum enuOrderExecution
        NONE = 0
    End Enum

    ''' <summary>The symbol types as the data settings name them.</summary>
    Public Class NSConst
        Public Enum enuSymbolType
            SYMBOL_TYPE_STOCK = VTBase80.enuSymbolType.enuSymbolTypeStock
            SYMBOL_TYPE_INDEX = VTBase80.enuSymbolType.enuSymbolTypeIndex
            SYMBOL_TYPE_FUTURE = VTBase80.enuSymbolType.enuSymbolTypeFuture
            SYMBOL_TYPE_MUTUAL_FUND = VTBase80.enuSymbolType.enuSymbolTypeFund
        End Enum
    End Class

    ''' <summary>The mouse button and shift key of a click (the values a chart passes).</summary>
    Public Const vbLeftButton As Short = 1
    Public Const vbShiftMask As Short = 1

    ''' <summary>
    ''' The installation lacks something the engine can't run without: the message is logged,
    ''' shown and flagged as an error.
    ''' </summary>
    Public Sub CriticalError(ByVal sMessage As String)
        Log("[Critical] " & sMessage)
        SetErrorOccurred(True)
        MsgBox(sMessage, MsgBoxStyle.Critical)
    End Sub

    ''' <summary>Logs how long a step took since nBeginTicks (DateTime ticks) when optimization tracing is on.</summary>
    Public Sub TraceTiming(ByVal nBeginTicks As Long, ByVal sText As String)
        If gtsOptimize.TraceInfo Then
            Log(sText & (New TimeSpan(Now.Ticks - nBeginTicks)).TotalMilliseconds.ToString("0") & " ms")
        End If
    End Sub

    ''' <summary>Raises the current error again, with the module and procedure it passed through.</summary>
    Public Sub RaiseError(ByVal sModule As String, ByVal sProcedure As String)
        Err.Raise(Err.Number, sModule & "." & sProcedure, Err.Description)
    End Sub

    ''' <summary>The order of two dates, as Date.Compare.</summary>
    Public Function CompareDates(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer
        Return Date.Compare(dDate1, dDate2)
    End Function

End Module
